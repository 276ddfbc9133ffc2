// Stand-in for the maker's SPIWPFLib, which is not available: the WPF helpers of its client
// programs, the theme object (WPFTheme: error and alert boxes, and the colours of windows, tabs,
// grids and panels, here the plain system colours) and WPFScreen (keeps a window on the screen).
// Only the members the tray client calls.
using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Threading;
using SPIStdBaseLib;
using Telerik.Windows.Controls;

namespace SPIWPFLib
{
    /// <summary>The client's look and its message boxes.</summary>
    public class WPFTheme
    {
        private readonly SPIBase _Spi;
        private readonly Application _Application;

        /// <param name="Spi">The program's SPIBase (trace and program name).</param>
        /// <param name="App">The WPF application whose dispatcher shows the boxes.</param>
        /// <param name="ThemeName">The theme; this stand-in always uses the system colours.</param>
        public WPFTheme(SPIBase Spi, Application App, string ThemeName)
        {
            _Spi = Spi;
            _Application = App;
        }

        /// <summary>Records the error in the trace and shows it to the user (on the UI thread).</summary>
        public void DebugNotify(Exception ex, Window Owner)
        {
            if (ex == null) return;
            SPIBase spi = _Spi ?? SPIBaseSource.cSPI;
            if (spi != null)
            {
                spi.SPI_ErrAttach(0, "", false, -1, true, SPIBase.EventSeverity.Error, SPIBase.EventCategory.GENERIC, ex);
            }
            string text = SPIException.SPI_ExceptionMessage(ex);
            ShowBox(Owner, text, MessageBoxImage.Error);
        }

        /// <summary>Shows a message to the user (on the UI thread).</summary>
        public void DisplayAlert(string Message)
        {
            ShowBox(null, Message ?? "", MessageBoxImage.Information);
        }

        public void SetWindowToTheme(Window Window)
        {
            if (Window == null) return;
            Window.Background = SystemColors.WindowBrush;
            Window.Foreground = SystemColors.WindowTextBrush;
        }

        public void SetRadTabTheme(RadTabControl TabControl)
        {
            if (TabControl == null) return;
            TabControl.Background = SystemColors.ControlBrush;
            TabControl.Foreground = SystemColors.ControlTextBrush;
        }

        public void SetRadGridviewTheme(RadGridView GridView)
        {
            if (GridView == null) return;
            GridView.Background = SystemColors.WindowBrush;
            GridView.Foreground = SystemColors.WindowTextBrush;
            GridView.RowBackground = SystemColors.WindowBrush;
            GridView.AlternatingRowBackground = SystemColors.ControlLightLightBrush;
            GridView.HorizontalGridLinesBrush = SystemColors.ControlLightBrush;
            GridView.VerticalGridLinesBrush = SystemColors.ControlLightBrush;
        }

        public void SetPanelToTheme(Panel Panel)
        {
            if (Panel == null) return;
            Panel.Background = SystemColors.ControlBrush;
            TextElementForeground(Panel, SystemColors.ControlTextBrush);
        }

        private static void TextElementForeground(DependencyObject element, Brush brush)
        {
            System.Windows.Documents.TextElement.SetForeground(element, brush);
        }

        private void ShowBox(Window owner, string text, MessageBoxImage image)
        {
            string caption = (_Spi ?? SPIBaseSource.cSPI)?.ProgramName ?? "";
            Dispatcher dispatcher = _Application?.Dispatcher ?? owner?.Dispatcher;
            Action show = () =>
            {
                Window o = owner;
                if (o == null || !o.IsVisible)
                {
                    o = _Application?.Windows.OfType<Window>().FirstOrDefault(w => w.IsVisible && w.IsActive);
                }
                if (o != null)
                {
                    MessageBox.Show(o, text, caption, MessageBoxButton.OK, image);
                }
                else
                {
                    MessageBox.Show(text, caption, MessageBoxButton.OK, image);
                }
            };
            if (dispatcher == null || dispatcher.CheckAccess())
            {
                show();
            }
            else
            {
                dispatcher.BeginInvoke(show);
            }
        }
    }

    /// <summary>Screen helpers.</summary>
    public static class WPFScreen
    {
        /// <summary>Moves (and if need be shrinks) the window so that it lies inside the work area.</summary>
        public static void FitOntoScreen(Window Window)
        {
            if (Window == null) return;
            Rect area = SystemParameters.WorkArea;
            double width = !double.IsNaN(Window.Width) ? Window.Width : Window.ActualWidth;
            double height = !double.IsNaN(Window.Height) ? Window.Height : Window.ActualHeight;
            if (width > area.Width)
            {
                Window.Width = width = area.Width;
            }
            if (height > area.Height)
            {
                Window.Height = height = area.Height;
            }
            double left = double.IsNaN(Window.Left) ? area.Left + (area.Width - width) / 2 : Window.Left;
            double top = double.IsNaN(Window.Top) ? area.Top + (area.Height - height) / 2 : Window.Top;
            Window.Left = Math.Max(area.Left, Math.Min(left, area.Right - width));
            Window.Top = Math.Max(area.Top, Math.Min(top, area.Bottom - height));
        }
    }
}
