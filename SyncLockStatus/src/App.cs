using System;
using System.Windows;

namespace SyncLockStatus
{
    /// <summary>
    /// The start: the WPF application and the tray window. The window hides itself and lives in the
    /// tray, so the application runs until the tray's Shutdown calls Application.Current.Shutdown().
    /// </summary>
    public static class App
    {
        [STAThread]
        public static int Main()
        {
            var app = new Application { ShutdownMode = ShutdownMode.OnExplicitShutdown };
            var window = new LockStatusWindow();

            // The window sets DataContext only when AppInit succeeded; otherwise it closed itself
            // without its cleanup, which is done here.
            if (window.DataContext == null)
            {
                if (window.NotifyIcon != null)
                {
                    window.NotifyIcon.Visible = false;
                    window.NotifyIcon.Dispose();
                }
                SPIStdBaseLib.SPIBaseSource.cSPI?.Dispose();
                return 1;
            }
            return app.Run();
        }
    }
}
