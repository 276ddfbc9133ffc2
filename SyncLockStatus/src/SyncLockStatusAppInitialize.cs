using System;
using System.IO;
using System.Threading.Tasks;
using System.Windows.Media;
using System.Windows.Threading;
using SPIClientConfigLib;
using SPIComServiceSetLib;
using SPIStdBaseLib;
using ZalleRen;

namespace SyncLockStatus
{
    /// <summary>
    /// Starts the client's connections: the communications configuration in the user's local XML
    /// file, the client settings with the tray icon's balloon tips, the scheduler network
    /// (Globals.ServiceSet), the user identities, the stored servers, and scheduler discovery.
    /// </summary>
    internal class SyncLockStatusAppInitialize
    {
        /// <summary>
        /// Returns false when the start failed (the error is recorded and shown); the caller then
        /// closes the window.
        /// </summary>
        public bool AppInit(System.Windows.Forms.NotifyIcon NotifyIcon, Dispatcher UIDispatcher, ImageSource AppIcon)
        {
            int Trace = 0;
            SPIComConfig ComConfig = null;

            try
            {
                Trace = SPIBaseSource.cSPI.SPIEnter("SyncLockStatusAppInitialize.AppInit", SPIBase.EnterExitTraceLevels.ENTEREXIT);

                // The client's own configuration file, under the user's local application data.
                string ConfigFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "BravaDor", "SyncLockStatus");
                Directory.CreateDirectory(ConfigFolder);
                Globals.g_NetConfigPath = Path.Combine(ConfigFolder, "SyncLockStatus.xml");

                ComConfig = new SPIComConfig(SPIBaseSource.cSPI, (SPIBase.ProductIds)ProductIds.SUSO);
                ComConfig.InitServiceConfig(Globals.g_NetConfigPath);

                Globals.g_ClientConfig = new SPIClientConfig(ComConfig, NotifyIcon, UIDispatcher) { ClientAppIcon = AppIcon };

                // Through the property, so that the set's five event handlers attach.
                Globals.ServiceSet = new ComServiceSet(ComConfig);

                Globals.UpdateConnectionUsers();
                Globals.CreateClientsFromDB();

                // Discovery may block, so it runs off the UI thread; what it finds arrives as events.
                ComServiceSet ServiceSet = Globals.ServiceSet;
                Task.Factory.StartNew(() =>
                {
                    try
                    {
                        ServiceSet.LocateSchedulers();
                    }
                    catch (ObjectDisposedException)
                    {
                        // The client shut down meanwhile.
                    }
                    catch (Exception ex)
                    {
                        SPIBaseSource.SPI_AssertErrAttach(ex);
                    }
                }, TaskCreationOptions.LongRunning);

                return true;
            }
            catch (Exception ex)
            {
                SPIBaseSource.SPI_AssertErrAttach(ex);

                if (Globals.ServiceSet != null)
                {
                    // Disposes the configuration too.
                    Globals.ServiceSet.Dispose();
                    Globals.ServiceSet = null;
                }
                else if (ComConfig != null)
                {
                    ComConfig.Dispose();
                }

                Globals.g_WPFThemes?.DisplayAlert(SPIException.SPI_ExceptionMessage(ex));
                return false;
            }
            finally
            {
                SPIBaseSource.cSPI.SPIExit(Trace);
            }
        }
    }
}
