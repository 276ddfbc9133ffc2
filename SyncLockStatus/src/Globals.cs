using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using SPIClientConfigLib;
using ZalleRen;
using SPIComServiceSetLib;
using SPIFileIOShared;
using SPIStdBaseLib;
using SPIStdBaseWLib;
using SPIStdEnumLib;
using SPIWPFLib;

namespace SyncLockStatus
{
    /// <summary>
    /// Shared state for the tray client: known servers, the live lock list and its index, and the
    /// handlers for ComServiceSet events.
    /// </summary>
    static class Globals
    {
        const string ModuleName = "Globals";

        #region Private Fields

        // This mutex controls updating of the database.
        static SPIMutexTraced m_LockDBUpdates = new SPIMutexTraced("m_LockDBUpdates");

        /// <summary>
        /// Index of g_LockList by LockId. Every add or remove touches both collections together, so
        /// they always hold the same records. Only the UI-thread package handler changes them.
        /// </summary>
        static Dictionary<Guid, LockStatusRec> m_IdxLockStatus = new Dictionary<Guid, LockStatusRec>();

        [System.Runtime.CompilerServices.AccessedThroughProperty("ServiceSet")]
        private static ComServiceSet _ServiceSet;

        #endregion

        #region Public Fields

        public static readonly Guid g_RemoteDBGuid = new Guid("F72463E3-E975-40E7-848D-0FA39CCC9960");

        public static string g_NetConfigPath = "";

        #endregion Public Fields

        #region Internal Fields

        internal static SPIBaseW cSPIW;

        #endregion Internal Fields

        #region Public Properties
        
        [System.Diagnostics.DebuggerNonUserCode()]
        public static ComServiceSet ServiceSet
        {
            get
            {
                return _ServiceSet;
            }

            [System.Diagnostics.DebuggerNonUserCode()]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                if (_ServiceSet != null)
                {
                    // ComServerItem events
                    _ServiceSet.AgentDiscovered -= ServiceSet_AgentDiscovered;
                    _ServiceSet.ConnectionEstablished -= ServiceSet_ConnectionEstablished;
                    _ServiceSet.ConnectionLost -= ServiceSet_ConnectionLost;
                    _ServiceSet.ConnectionRecovered -= ServiceSet_ConnectionRecovered;
                    _ServiceSet.StatusPackagesEvent -= ServiceSet_StatusPackages;
                }

                _ServiceSet = value;

                if (value != null)
                {
                    // ComServerItem events
                    _ServiceSet.AgentDiscovered += ServiceSet_AgentDiscovered;
                    _ServiceSet.ConnectionEstablished += ServiceSet_ConnectionEstablished;
                    _ServiceSet.ConnectionLost += ServiceSet_ConnectionLost;
                    _ServiceSet.ConnectionRecovered += ServiceSet_ConnectionRecovered;
                    _ServiceSet.StatusPackagesEvent += ServiceSet_StatusPackages;
                }
            }
        }
        
        public static ObservableCollection<SchedulerServiceItem> g_Servers { get; set; } = new ObservableCollection<SchedulerServiceItem>();

        public static SPIClientConfig g_ClientConfig;

        public static WPFTheme g_WPFThemes;

        public static LockStatusWindow g_LockStatusWindow;

        public static System.Collections.ObjectModel.ObservableCollection<LockStatusRec> g_LockList
        {
            get
            {
                return _LockList;
            }
        }

        #endregion

        #region ServiceSet event handlers

        /// <summary>
        /// ProcessServiceSet may block in LocateSchedulers, so it runs on its own task and the
        /// event thread returns at once. OnlyIfNew true leaves an already running scheduler alone.
        /// </summary>
        private static void ServiceSet_AgentDiscovered(ComServiceItem ServiceItem)
        {
            int Trace = 0;

            try
            {
                Trace = SPIBaseSource.cSPI.SPIEnter("Globals.ServiceSet_AgentDiscovered " + ServiceItem.DisplayName(), SPIBase.EnterExitTraceLevels.ENTEREXIT);

                Task.Factory.StartNew(() =>
                {
                    // Dont display balloon tip about the scheduler just being auto-found to avoid nuissance pop-ups on every client start.
                    ProcessServiceSet(ServiceItem, true);
                }, TaskCreationOptions.LongRunning);   // Shouldnt be too long running

            }
            catch (Exception ex)
            {
                g_WPFThemes.DebugNotify(ex, null);
            }
            finally
            {
                SPIBaseSource.cSPI.SPIExit(Trace);
            }
        }

        /// <summary>
        /// OnlyIfNew false forces an existing item to reconnect and resubscribe, even if its
        /// scheduler is marked running.
        /// </summary>
        private static void ServiceSet_ConnectionEstablished(ComServiceItem ServiceItem)
        {
            int Trace = 0;

            try
            {
                Trace = SPIBaseSource.cSPI.SPIEnter("Globals.ServiceSet_ConnectionEstablished " + ServiceItem.DisplayName(), SPIBase.EnterExitTraceLevels.ENTEREXIT);

                Task.Factory.StartNew(() =>
                {
                    // Display balloon tip about the server re-establishing connection to the client
                    ProcessServiceSet(ServiceItem, false);
                }, TaskCreationOptions.LongRunning);  // Dont know if this is needed, but Im being careful not to run too many long running tasks because theyre a limited resource.

            }
            catch (Exception ex)
            {
                g_WPFThemes.DebugNotify(ex, null);
            }
            finally
            {
                SPIBaseSource.cSPI.SPIExit(Trace);
            }
        }

        /// <summary>
        /// ProcessServiceSet_ConnectionLost changes items bound to the UI, so it always runs on the
        /// lock window's dispatcher thread. When already on that thread it runs inline instead of
        /// being queued.
        /// </summary>
        private static void ServiceSet_ConnectionLost(ComServiceItem ServiceItem, SPIException exSPI, string ServiceName)
        {
            int Trace = 0;

            try
            {
                Trace = SPIBaseSource.cSPI.SPIEnter("Globals.ServiceSet_ConnectionLost", SPIBase.EnterExitTraceLevels.ENTEREXIT);

                if (SPIBaseSource.cSPI.cSPILog.LogIsActive)
                {
                    SPIBaseSource.cSPI.cSPILog.InsertMsg(string.Format("Connection lost to {0}", ServiceItem.DisplayName()) + "\r\n" + SPIException.SPI_ExceptionMessage(exSPI));
                }

                // Note that the scheduler might possibly shutdown while we are connecting to it, in which case we would
                // recieve this ConnectionLost event.  But because the connection is never established the proxy will
                // never be Closed nor actually connected, so .Net does not report a ConnectionLost event to us, and therefore
                // no balloon will be displayed.

                // Our apps require that events be processed only on the UI thread
                if (System.Threading.Thread.CurrentThread == g_LockStatusWindow.Dispatcher.Thread)
                {
                    // No need to dispatch this event to the UI thread
                    ProcessServiceSet_ConnectionLost(ServiceItem);
                }
                else
                {
                    // Dispatch this event to the UI thread
                    g_LockStatusWindow.Dispatcher.BeginInvoke((Action)delegate ()
                    {
                        ProcessServiceSet_ConnectionLost(ServiceItem);
                    });
                }
            }
            catch (Exception ex)
            {
                g_WPFThemes.DebugNotify(ex, null);
            }
            finally
            {
                SPIBaseSource.cSPI.SPIExit(Trace);
            }
        }

        /// <summary>
        /// Matches the service against g_Servers. If none matches, nothing changes. The balloon
        /// fires once per change from connected to lost. Example: two ConnectionLost events in a
        /// row show one pop-up.
        /// </summary>
        private static void ProcessServiceSet_ConnectionLost(ComServiceItem ServiceItem)
        {
            int Trace = 0;

            try
            {
                Trace = SPIBaseSource.cSPI.SPIEnter("Globals.ProcessServiceSet_ConnectionLost", SPIBase.EnterExitTraceLevels.ENTEREXIT);

                // We need to match the ComServerItem to our collection of SchedulerServiceItems
                foreach (SchedulerServiceItem TempServerItem in g_Servers)
                {
                    if (TempServerItem.ComService == ServiceItem)
                    {
                        if (TempServerItem.ComService.HasScheduler)
                        {
                            TempServerItem.ToolTipMessage = SPIBaseSource.SPI_Msg(6184);    // "Shutdown";
                        }
                        else
                        {
                            TempServerItem.ToolTipMessage = SPIBaseSource.SPI_Msg(6185);   // "Shutdown (Not a SyncLock scheduler)";
                        }
                        TempServerItem.ConnectionStatusChanged();

                        if (TempServerItem.ReportedAsConnected)
                        {
                            TempServerItem.ReportedAsConnected = false;

                            // Only report as error if it was previously reported as connected, in other words warning us 
                            // of a change in connection status.
                            if (!TempServerItem.ReportedAsError)
                            {
                                TempServerItem.ReportedAsError = true;
                                // Display balloon tip to alert the user of a lost connection.
                                g_ClientConfig.DisplayBalloonTip(string.Format(SPIBaseSource.SPI_Msg(5715), ServiceItem.DisplayName())   // "Disconnected from scheduler on {0}"
                                        , g_LockStatusWindow.PopUpDisplayTime, SPIBaseSource.SPI_Msg(6186), System.Windows.Forms.ToolTipIcon.Error);  // "Error"
                            }
                        }
                        break;
                    }
                }
            }
            catch (Exception ex)
            {
                g_WPFThemes.DebugNotify(ex, null);
            }
            finally
            {
                SPIBaseSource.cSPI.SPIExit(Trace);
            }
        }

        /// <summary>
        /// Only logs. The server item's state and tooltip are left unchanged here.
        /// </summary>
        private static void ServiceSet_ConnectionRecovered(ComServiceItem ServiceItem, string ServiceName)
        {
            if (SPIBaseSource.cSPI.cSPILog.LogIsActive)
            {
                SPIBaseSource.cSPI.cSPILog.InsertMsg(string.Format("ServiceSet_ConnectionRecovered for {0}, ServiceName={1}",
                    ServiceItem.DisplayName(), ServiceName));
            }
        }

        /// <summary>
        /// The lock list and server items are bound to the UI, so package handling always runs on
        /// the application dispatcher thread. BeginInvoke returns at once, so the event source is
        /// not held up.
        /// </summary>
        private static void ServiceSet_StatusPackages(StatusPackage[] StatusPackages, Guid ComServiceId)
        {
            // Our apps require that events be processed only on the UI thread
            if (System.Threading.Thread.CurrentThread == System.Windows.Application.Current.Dispatcher.Thread)
            {
                // No need to dispatch this event to the UI thread
                ProcessStatusPackages(StatusPackages, ComServiceId);
            }
            else
            {
                // Dispatch this event to the UI thread
                System.Windows.Application.Current.Dispatcher.BeginInvoke((Action)delegate ()
                {
                    ProcessStatusPackages(StatusPackages, ComServiceId);
                });
            }
        }

        /// <summary>
        /// Packages are applied in array order. Each one's reset marker and its fresh lock entries
        /// must stay in sequence. The array must not be null.
        /// </summary>
        private static void ProcessStatusPackages(StatusPackage[] StatusPackages, Guid ComServiceId)
        {
            foreach(StatusPackage StatusPackageItem in StatusPackages)
            {
                ProcessServiceSet_StatusPackage(StatusPackageItem, ComServiceId);
            }
        }

        private static SPIMutexTraced ProcessServiceSet_StatusPackage_LockStatusPkg = new SPIMutexTraced("LockStatusPkg");

        /// <summary>
        /// Must be synchronized because events are coming back from multiple COM objects that may be simultaneously
        /// on different threads.
        /// </summary>
        /// <param name="StatusPackage">Info packet from .NET Remoting schduler object</param>
        /// <param name="ComServiceId">The ComServiceId of the object that was signalled</param>
        private static void ProcessServiceSet_StatusPackage(StatusPackage StatusPackage, Guid ComServiceId)
        {
            int Trace = 0;

            try
            {
                // The mutex is taken before anything else, so a whole package, including a reset
                // and the tray text update, is applied as one unit. The finally releases it on
                // every path.
                ProcessServiceSet_StatusPackage_LockStatusPkg.WaitOne();
                Trace = SPIBaseSource.cSPI.SPIEnter("Globals.ProcessServiceSet_StatusPackage", SPIBase.EnterExitTraceLevels.ENTEREXIT);
                // PriorLocks stays null unless this package carries the Guid.Empty reset marker.
                // When set, it is a snapshot of the whole g_LockList, covering every scheduler and
                // not only this one. It carries MyAccessBlocked across the reset and finds locks
                // that were not re-sent.
                Dictionary<Guid, LockStatusRec> PriorLocks = null;

                // insert received info into log file
                if (SPIBaseSource.cSPI.cSPILog.LogIsActive)
                {
                    SPIBaseSource.cSPI.cSPILog.InsertMsg(StatusPackage.ToString());
                }

                // if there is a change to the LockedStatus(s)
                if (StatusPackage.LockStatuses != null &&
                    ((StatusPackage.StatusChange &
                            StatusPackage.StatusChangeFlags.LockStatuses
                     ) != 0
                    )
                   )
                {
                    foreach (LockStatus LockItem in StatusPackage.LockStatuses)
                    {
                        // The reset marker must come before the fresh entries in the same
                        // LockStatuses array. Entries processed before it would be wiped with the
                        // rest of this scheduler's records.
                        if (LockItem.LockId == Guid.Empty)
                        {
                            // This special case means clear our current cache of knowledge about this scheduler,
                            // since we are about to receive fresh info about everything that is currently locked on
                            // this scheduler.
                            PriorLocks = new Dictionary<Guid, LockStatusRec>();
                            foreach (LockStatusRec TempItem in g_LockList)
                            {
                                if (!PriorLocks.ContainsKey(TempItem.LockId))
                                {
                                    PriorLocks.Add(TempItem.LockId, TempItem);
                                }
                            }

                            // Deleting the items from the observable collection must be done in reverse order, because otherwise
                            // when they are removed the gridview might turn the item red to indicate its being deleted, then it
                            // tries to remove the item from its collection -- but we already removed it so it gives an error.
                            // If we do them in reverse order however, when the one higher up in the GridView tries to remove
                            // the item itself by redding it and trying to remove it, it will not be in the GridView because
                            // its being removed on a lower index later in this loop.
                            for (int Index = m_IdxLockStatus.Count - 1; Index >= 0; Index--)
                            {
                                LockStatusRec LockStatusRecAtIndex = m_IdxLockStatus.Values.ElementAtOrDefault(Index);

                                // Only records from the signalling scheduler are dropped. Locks
                                // held on other schedulers stay in both collections.
                                if (LockStatusRecAtIndex.ComServiceId == ComServiceId)
                                {
                                    g_LockList.Remove(m_IdxLockStatus.Values.ElementAtOrDefault(Index));
                                    m_IdxLockStatus.Remove(LockStatusRecAtIndex.LockId);
                                }
                            }
                        }
                        else
                        {
                            LockStatusRec LockStatusRecTemp = null;
                            m_IdxLockStatus.TryGetValue(LockItem.LockId, out LockStatusRecTemp);

                            // A null or empty FileName means the lock was released. A release for
                            // an unknown LockId is ignored.
                            if ((LockItem.FileName ?? string.Empty).Length == 0)
                            {
                                // A blank filename here mean the lock was released.
                                if (LockStatusRecTemp != null)
                                {
                                    g_LockList.Remove(LockStatusRecTemp);   // this gets rid of it from the UI
                                    m_IdxLockStatus.Remove(LockItem.LockId);    // this gets rid of it from our internal collection

                                    if (LockStatusRecTemp.MyAccessBlocked)
                                    {
                                        g_ClientConfig.DisplayBalloonTip(string.Format(SPIBaseSource.SPI_Msg(6899),  // "Released: {0} on {1}"
                                                LockStatusRecTemp.FileName, LockStatusRecTemp.ServerName),
                                                g_LockStatusWindow.PopUpDisplayTime,
                                                SPIBaseSource.SPI_Msg(6900),    // "Released"
                                                System.Windows.Forms.ToolTipIcon.Info,
                                                SPIClientConfigLib.BalloonTip.TipTypes.Released,
                                                LockStatusRecTemp.LockId.ToString());
                                    }
                                }
                            }
                            else
                            {
                                // False by default, so a brand-new lock that already blocks this
                                // user raises exactly one warning.
                                bool PriorAccessBlocked = false;

                                if (LockStatusRecTemp != null)
                                {
                                    PriorAccessBlocked = LockStatusRecTemp.MyAccessBlocked;
                                }
                                else
                                {
                                    // There isnt a lock with this id, so create it and add it to our collection
                                    if (PriorLocks != null)
                                    {
                                        // If this is not our first after a database change, we will try to find it in the prior
                                        // internal collection of things we knew about the scheduler.  If we find it there
                                        // lets retain the prior setting that exists in our prior cache of locks.
                                        LockStatusRec TempLockItem = null;

                                        // Find lockId in prior collection
                                        if (PriorLocks.TryGetValue(LockItem.LockId, out TempLockItem))
                                        {
                                            // Remember the prior setting for MyAccessBlocked, so that we dont rudely immediately show a balloon when all we did was re-open the window.
                                            PriorAccessBlocked = TempLockItem.MyAccessBlocked;
                                        }
                                    }

                                    LockStatusRecTemp = new LockStatusRec(
                                                        LockItem.ComputerName,
                                                        LockItem.Folder,
                                                        LockItem.FileName,
                                                        LockItem.LockStartTime,
                                                        ComServiceId,
                                                        LockItem.LockId);

                                    // Control reaches here only when TryGetValue found nothing, so
                                    // Add cannot hit a duplicate key.
                                    m_IdxLockStatus.Add(LockStatusRecTemp.LockId, LockStatusRecTemp);
                                    g_LockList.Add(LockStatusRecTemp);
                                }

                                // The scheduler might send us status multiple times even if we havent changed blocked status
                                // therefore we must remember our prior MyAccessBlocked setting in order to avoid raising pop-ups more than once.
                                LockStatusRecTemp.Owner = LockItem.LockOwner;
                                LockStatusRecTemp.BlockedUsers = LockItem.BlockedUsers;

                                SPIBaseSource.cSPI.cSPILog.InsertMsg(string.Format("LockId={2}, MyAccessBlock={0}, PriorAccessBlocked={1}", LockStatusRecTemp.MyAccessBlocked, PriorAccessBlocked, LockStatusRecTemp.LockId));
                                // The warning fires only on a change from not blocked to blocked.
                                // Example: three packages in a row reporting the same blocked lock
                                // give one balloon, not three.
                                if (LockStatusRecTemp.MyAccessBlocked && !PriorAccessBlocked)
                                {
                                    g_ClientConfig.DisplayBalloonTip(string.Format(SPIBaseSource.SPI_Msg(6897),
                                            LockStatusRecTemp.FileName, LockStatusRecTemp.Owner, LockStatusRecTemp.ServerName),
                                            g_LockStatusWindow.PopUpDisplayTime,
                                            SPIBaseSource.SPI_Msg(6898),    // "Warning"
                                            System.Windows.Forms.ToolTipIcon.Warning,
                                            SPIClientConfigLib.BalloonTip.TipTypes.LockedBlocked,
                                            LockStatusRecTemp.LockId.ToString());
                                }
                            }
                        }
                    }
                }

                // There might be some locks that remain that werent represented in the instance we're given.
                if (PriorLocks != null)
                {
                    // Only locks missing from m_IdxLockStatus after the refresh raise a Released
                    // tip. Locks from other schedulers are in the snapshot too, but they were
                    // never removed, so they produce no pop-up.
                    foreach (LockStatusRec TempLockItem in PriorLocks.Values)
                    {
                        if (!m_IdxLockStatus.ContainsKey(TempLockItem.LockId) && TempLockItem.MyAccessBlocked)
                        {
                            // This lock is about to get removed so if it was blocked previously let them know it was released.
                            g_ClientConfig.DisplayBalloonTip(string.Format(SPIBaseSource.SPI_Msg(6899),  // "Released: {0} on {1}"
                                            TempLockItem.FileName, TempLockItem.ServerName),
                                    g_LockStatusWindow.PopUpDisplayTime,
                                    SPIBaseSource.SPI_Msg(6900),    // "Released"
                                    System.Windows.Forms.ToolTipIcon.Info,
                                    SPIClientConfigLib.BalloonTip.TipTypes.Released,
                                    TempLockItem.LockId.ToString());
                        }
                    }
                }

                // find the schdeduler whos calling us back, then update its item.
                SchedulerServiceItem TempServerItem = null;
                // If this service is not in g_Servers, TempServerItem stays null. An admin message
                // is then still shown as a balloon but not as a tooltip.
                ComServiceItem ThisServiceItem = ServiceSet[ComServiceId];
                foreach (SchedulerServiceItem TempItem in g_Servers)
                {
                    if (TempItem.ComService == ThisServiceItem)
                    {
                        TempServerItem = TempItem;
                        break;
                    }
                }

                if ((StatusPackage.Messages ?? string.Empty).Length > 0)
                {
                    // display ComputerAdmin's notification message to the SyncLock GUI user
                    if (TempServerItem != null)
                    {
                        TempServerItem.ToolTipMessage = StatusPackage.Messages;
                    }

                    g_ClientConfig.DisplayBalloonTip(StatusPackage.Messages, g_LockStatusWindow.PopUpDisplayTime, SPIBaseSource.SPI_Msg(5359), System.Windows.Forms.ToolTipIcon.Error); // "Admin notification", Error
                }

                // Counts lock records across all schedulers, not distinct owners. Two locks
                // blocking this user give "2" even if one person holds both. The text is
                // recomputed after every package.
                int NumBlockedForMe = g_LockList.Where(c => c.MyAccessBlocked).Count();
                if (NumBlockedForMe == 0)
                {
                    g_LockStatusWindow.NotifyIcon.Text = SPIBaseSource.SPI_Msg(5360);   // "See locks affecting me"
                }
                else if (NumBlockedForMe == 1)
                {
                    g_LockStatusWindow.NotifyIcon.Text = SPIBaseSource.SPI_Msg(5361);  // "Someone is blocking me"
                }
                else
                {
                    g_LockStatusWindow.NotifyIcon.Text = string.Format(SPIBaseSource.SPI_Msg(5362), NumBlockedForMe);    // "{0} people are blocking me"
                }

            }
            catch (Exception ex)
            {
                g_WPFThemes.DebugNotify(ex, null);
            }
            finally
            {
                SPIBaseSource.cSPI.SPIExit(Trace);
                ProcessServiceSet_StatusPackage_LockStatusPkg.ReleaseMutex();
            }
        }

        #endregion

        #region Client methods

        /// <summary>
        /// Services currently inside ProcessServiceSet. A second discovery or connection event for
        /// the same service that arrives meanwhile is dropped, not queued.
        /// </summary>
        static List<ComServiceItem> ProcessServiceSet_BusyServices = new List<ComServiceItem>();

        /// <summary>
        /// Runs on a background task. Each found scheduler is connected on the UI thread, because
        /// ConnectToScheduler changes g_Servers.
        /// </summary>
        private static void ProcessServiceSet(ComServiceItem ServiceItem, bool OnlyIfNew)
        {
            int Trace;

            // Exit if we are already working on this service
            lock (ProcessServiceSet_BusyServices)
            {
                if (ProcessServiceSet_BusyServices.Contains(ServiceItem))
                {
                    return;
                }
                ProcessServiceSet_BusyServices.Add(ServiceItem);
            }

            Trace = 0;
            try
            {
                Trace = SPIBaseSource.cSPI.SPIEnter("Globals.ProcessServiceSet", SPIBase.EnterExitTraceLevels.ENTEREXIT);

                if (SPIBaseSource.cSPI.cSPILog.LogIsActive)
                {
                    SPIBaseSource.cSPI.cSPILog.InsertMsg(string.Format("{0} AutoDiscovered={1}, ServiceConfigsFlags={2}",
                        ServiceItem.DisplayName(), ServiceItem.AutoDiscovered, ServiceItem.ComputerConfig.ServiceConfigsFlags));
                }

                // Connect to scheduler on this service so that we know about the locks
                List<ComServiceItem> SchedulerItems = ServiceSet.LocateSchedulers();

                // Sometimes picture server scheduler is not there but we did find it because we connected directly with this server
                if (ServiceItem.HasScheduler && !SchedulerItems.Contains(ServiceItem))
                {
                    SchedulerItems.Add(ServiceItem);
                }

                foreach (ComServiceItem LocalScheduler in SchedulerItems)
                {
                    if (SPIBaseSource.cSPI.cSPILog.LogIsActive)
                    {
                        SPIBaseSource.cSPI.cSPILog.InsertMsg(string.Format("{0} was recognized as a scheduler by LocateSchedulers", LocalScheduler.DisplayName()));
                    }

                    if (System.Threading.Thread.CurrentThread == g_LockStatusWindow.Dispatcher.Thread)
                    {
                        // No need to dispatch this call to the UI thread
                        ConnectToScheduler(LocalScheduler, OnlyIfNew, true);
                    }
                    else
                    {
                        // Dispatch this event to the UI thread
                        g_LockStatusWindow.Dispatcher.BeginInvoke((Action)delegate ()
                        {
                            ConnectToScheduler(LocalScheduler, OnlyIfNew, true);
                        });
                    }
                }
            }
            catch (Exception ex)
            {
                g_WPFThemes.DebugNotify(ex, null);
            }
            finally
            {
                lock (ProcessServiceSet_BusyServices)
                {
                    ProcessServiceSet_BusyServices.Remove(ServiceItem);
                }
                SPIBaseSource.cSPI.SPIExit(Trace);
            }
        }

        /// <summary>
        /// Find or Create a ServerItem corresponding to the specified ComServiceItem.
        /// </summary>
        /// <param name="ServiceItem">ComServiceItem</param>
        /// <param name="MarkAsScheduler">When True, then the underlying ComputerConfig is marked as a scheduler</param>
        /// <returns></returns>
        private static SchedulerServiceItem ConnectToScheduler(ComServiceItem ServiceItem, bool OnlyIfNew, bool MarkAsScheduler)
        {
            SchedulerServiceItem ValueReturned = null;
            int Trace = 0;

            try
            {
                Trace = SPIBaseSource.cSPI.SPIEnter("Globals.ConnectToScheduler " + ServiceItem.ComServerName, SPIBase.EnterExitTraceLevels.ENTEREXIT);

                LockDBUpdates();

                // Find the serverItem corresponding to this service.
                foreach (SchedulerServiceItem TempItem in g_Servers)
                {
                    if (TempItem.ComService == ServiceItem)
                    {
                        // its already there, so return it.
                        ValueReturned = TempItem;
                        // OnlyIfNew with a running scheduler means nothing to do. Otherwise an
                        // existing item falls through and is reconnected and resubscribed.
                        if (OnlyIfNew && ValueReturned.SchedulerRunning)
                        {
                            // Already running, and the OnlyIfNew flag is set, so no need to do anything.
                            return ValueReturned;
                        }
                        else
                        {
                            // dont exit: we need to attempt reconnection in case the scheduler comes online again
                            break;
                        }
                    }
                }

                if (ValueReturned == null)
                {
                    // Create a new ComServerItem in the database
                    ServiceConfig TempSC = ServiceSet.clsSPIComConfig.FindOrCreateServiceConfig(ServiceItem.ComServerName, "",
                        SPIStdEnumLib.MFTEnums.AgentConfig_Flags.ServiceStarted, SPIStdEnumLib.MFTEnums.BindingTypes.DotNetTCP,
                        SPIStdEnumLib.MFTEnums.EncryptionTypes.Encrypt_AES256); // Since we dont know what the scheduler port is, specify zero which will prompt the QFind of the defaults

                    if (MarkAsScheduler)
                    {
                        TempSC.Flags |= SPIStdEnumLib.MFTEnums.Server_ServiceConfigsFlags.SchedulerRunning;
                    }

                    // convert it into the new SchedulerServiceItem that derives from ComServiceItem
                    ValueReturned = new SchedulerServiceItem(TempSC, ServiceItem);

                    // Add this new service to our list, and sort the list
                    List<SchedulerServiceItem> L = new List<SchedulerServiceItem>(g_Servers) { ValueReturned };
                    L.Sort();
                    g_Servers.Clear();
                    foreach (SchedulerServiceItem TempServerItem in L)
                    {
                        g_Servers.Add(TempServerItem);
                    }
                }

                if (ServiceItem.HasScheduler)
                {
                    // A licensed item with a live status connection has already subscribed
                    // successfully, so the remoting call is skipped.
                    if (ValueReturned.Licensed && ValueReturned.ComService.StatusConnected)
                    {
                        // The StatusSubscribe goes over remoting, so do it only if the scheduler is in a 
                        // state where it might be running.

                        // We are already connected and subscribed to this server, so dont bother
                        if (SPIBaseSource.cSPI.cSPILog.LogIsActive)
                        {
                            SPIBaseSource.cSPI.cSPILog.InsertMsg(string.Format("Already connected to {0}", ValueReturned.ComService.ComServerName));
                        }

                        // Do nothing further on this scheduler.
                        return ValueReturned;
                    }

                    // We havent tried to connect, or we failed to connect recently.
                    Task.Factory.StartNew(() =>
                    {
                        ConnectToSchedulerWorker(ValueReturned);
                    });
                }
                else
                {
                    // A server without a scheduler gets only a one-time "Connected" tip and an
                    // icon refresh. No subscription is made.
                    ValueReturned.ToolTipMessage = SPIBaseSource.SPI_Msg(6189);  // "Not a SyncLock Scheduler ('pskbcadm' Service)"

                    if (ValueReturned.ComService.StatusConnected)
                    {
                        if (!ValueReturned.ReportedAsConnected)
                        {
                            ValueReturned.ReportedAsConnected = true;
                            ValueReturned.ReportedAsError = false;

                            // Display balloon tip to alert the user
                            g_ClientConfig.DisplayBalloonTip(string.Format(SPIBaseSource.SPI_Msg(6190), ServiceItem.DisplayName()),   // "Connected to server '{0}'"
                                                        0,      // Until User Clicks Close
                                                        SPIBaseSource.SPI_Msg(5355),  // "Connected"
                                                        System.Windows.Forms.ToolTipIcon.Info);
                        }
                    }

                    ValueReturned.ConnectionStatusChanged();
                }
            }
            catch (Exception ex)
            {
                g_WPFThemes.DebugNotify(ex, null);
            }
            finally
            {
                SPIBaseSource.cSPI.SPIExit(Trace);

                // Release the mutex which allows our ComSvcItem_EventMonitor to continue
                m_LockDBUpdates.ReleaseMutex();
            }

            return ValueReturned;
        }

        /// <summary>
        /// Runs on a pool thread. ReportedAsConnected and ReportedAsError are a pair that gives one
        /// "Connected" tip per connect and one failure tip per run of failures. A failure clears
        /// ReportedAsConnected so the next success is reported. A success clears ReportedAsError so
        /// the next failure is reported.
        /// </summary>
        private static void ConnectToSchedulerWorker(SchedulerServiceItem SchedItem)
        {
            int Trace = 0;

            try
            {
                Trace = SPIBaseSource.cSPI.SPIEnter("Globals.ConnectToSchedulerWorker", SPIBase.EnterExitTraceLevels.ENTEREXIT);
                
                // subscribe to the service
                SubscribeRequest SubscribeData = new SubscribeRequest();
                SubscribeData.DBGuid = Guid.Empty;  // all dbs
                SubscribeData.DetailsNeeded = SubscribeRequest.StatusDetailFlags.LockStatuses | SubscribeRequest.StatusDetailFlags.NotifyMessages;   // Only things we actually want!
                SubscribeData.JobId = Guid.Empty;  // all jobs
                SubscribeData.RequestorGroups = "";   // this is returned to the caller, in their subscribe request, not by the subscription or subsequent calls

                // UserId and Password were set when connection was estalished

                // Use the current network connections to declare who the client represents so we can interrogate on lockStatus on their behalf.
                SubscribeData.RequestorUserId = m_ConnectionsUsers;

                // Clear any error message that might be remaining
                SchedItem.ToolTipMessage = null;

                SchedItem.ComService.StatusSubscribe(SubscribeData);
                // Set only after StatusSubscribe returned without throwing. From then on,
                // ConnectToScheduler treats the item as subscribed while its status connection
                // holds.
                SchedItem.Licensed = true;

                // Update tip for GridView
                SchedItem.ToolTipMessage = SPIBaseSource.SPI_Msg(6187);  // "Connected"
                // RequestorGroups is non-empty only if StatusSubscribe filled it in. It is then
                // added to the tooltip on its own line.
                if ((SubscribeData.RequestorGroups ?? string.Empty).Length > 0)
                {
                    // Update tip for GridView
                    SchedItem.ToolTipMessage += "\r\n" + SubscribeData.RequestorGroups;
                }

                if (!SchedItem.ReportedAsConnected)
                {
                    SchedItem.ReportedAsConnected = true;
                    SchedItem.ReportedAsError = false;

                    // Display balloon tip to alert the user
                    g_ClientConfig.DisplayBalloonTip(string.Format(SPIBaseSource.SPI_Msg(5358), SchedItem.ComService.DisplayName()),  // "Connected to scheduler on {0}"
                            g_LockStatusWindow.PopUpDisplayTime,
                            SPIBaseSource.SPI_Msg(5355),  // "Connected"
                            System.Windows.Forms.ToolTipIcon.Info);
                }
            }
            catch (SPIException ex)
            {
                SchedItem.ToolTipMessage = SPIException.SPI_ExceptionMessage(ex);
                SchedItem.ReportedAsConnected = false;

                if (!SchedItem.ReportedAsError)
                {
                    SchedItem.ReportedAsError = true;
                    // Display balloon tip to alert the user
                    g_ClientConfig.DisplayBalloonTip(SchedItem.ComService.DisplayName() + ": " + SPIException.SPI_ExceptionMessage(ex), g_LockStatusWindow.PopUpDisplayTime,
                            SPIBaseSource.SPI_Msg(5714), System.Windows.Forms.ToolTipIcon.Warning);      // "Connect to scheduler failed"
                }
            }
            catch (Exception ex)
            {
                SPIBaseSource.cSPI.SPI_ErrAttach(0, "", false, -1, false, SPIBase.EventSeverity.ERRInternal0, SPIBase.EventCategory.GENERIC, ex);
                SchedItem.ToolTipMessage = SPIBaseSource.SPI_Msg(6188) + SPIException.SPI_ExceptionMessage(ex);
                SchedItem.ReportedAsConnected = false;

                if (!SchedItem.ReportedAsError)
                {
                    SchedItem.ReportedAsError = true;
                    // Display balloon tip to alert the user
                    g_ClientConfig.DisplayBalloonTip(string.Format(SPIBaseSource.SPI_Msg(5717), SchedItem.ComService.DisplayName()) +    //"Unknown failure connecting to scheduler on {0}: "
                            SPIException.SPI_ExceptionMessage(ex), g_LockStatusWindow.PopUpDisplayTime,
                            SPIBaseSource.SPI_Msg(5357), System.Windows.Forms.ToolTipIcon.Warning);       // "Scheduler Connect Error"
                }
            }
            finally
            {
                // The icon refresh is queued to the UI thread because this worker runs off it. It
                // happens after both success and failure.
                g_LockStatusWindow.Dispatcher.BeginInvoke((Action)delegate ()
                {
                    // Update the icons
                    SchedItem.ConnectionStatusChanged();
                });

                SPIBaseSource.cSPI.SPIExit(Trace);
            }
        }

        /// <summary>
        /// Only stored configs marked as having a scheduler are turned into service items. Errors
        /// are logged and rethrown to the caller, unlike the event handlers, which swallow them.
        /// </summary>
        internal static void CreateClientsFromDB()
        {
            int Trace = 0;

            try
            {
                Trace = SPIBaseSource.cSPI.SPIEnter("Globals.CreateClientsFromDB", SPIBase.EnterExitTraceLevels.ENTEREXIT);

                // Connect to any services that were stored in the client comconfig that arent auto-discovered
                foreach (ServiceConfig TempSC in ServiceSet.clsSPIComConfig.ServiceConfigList())
                {
                    // Find or create a scheduler
                    if (TempSC.HasScheduler)
                    {
                        // Try to connect to a scheduler on it
                        ServiceSet.FindOrCreateServiceItem(TempSC.ComputerName, "", SPIStdEnumLib.MFTEnums.AgentConfig_Flags.ServiceStarted);
                    }
                }
            }
            catch (Exception ex)
            {
                SPIBaseSource.SPI_AssertErrAttach(ex);
                throw;
            }
            finally
            {
                SPIBaseSource.cSPI.SPIExit(Trace);
            }
        }

        /// <summary>
        /// Waits in 500 ms slices with a 15 ms sleep between tries, and never gives up. The caller
        /// must release m_LockDBUpdates exactly once.
        /// </summary>
        private static void LockDBUpdates()
        {
            while (true)
            {
                if (m_LockDBUpdates.WaitOne(500))
                {
                    break;
                }

                System.Threading.Thread.Sleep(15);
            }
        }

        public static string UserIdUppercase
        {
            get { return _UserIdUppercase; }
        }

        /// <summary>
        /// Computed once, when the type is initialised, in the form DOMAIN\USER in invariant upper
        /// case. Example: domain "Dom" and user "user1" give "DOM\USER1".
        /// </summary>
        private static string _UserIdUppercase = (Environment.UserDomainName + "\\" + Environment.UserName).ToUpperInvariant();

        internal static string m_ConnectionsUsers = "";

        /// <summary>
        /// Returns true only when the identity list changed, so the caller knows to resubscribe.
        /// The current user is always first. Any failure is logged and returns false, and the
        /// previous list is kept.
        /// </summary>
        internal static bool UpdateConnectionUsers()
        {
            bool ValueReturned = false;
            int Trace = 0;
            IntPtr hEnum = IntPtr.Zero;
            IntPtr ptrBase = IntPtr.Zero;

            try
            {
                Trace = SPIBaseSource.cSPI.SPIEnter("Globals.UpdateConnectionUsers", SPIBase.EnterExitTraceLevels.ENTEREXIT);

                int Return = 0;
                List<string> ConnectionUserIds = new List<string>();
                ConnectionUserIds.Add(UserIdUppercase);

                WinAPIs.NETRESOURCE Resource = new WinAPIs.NETRESOURCE();
                int Result = WinAPIs.WNetOpenEnum(
                  WinAPIs.RESOURCE_CONNECTED,
                  0,        // any resource type
                  0x13,     // connectable, container and attached resources
                  ref Resource,
                  ref hEnum);

                if (Result != 0)
                {
                    string Msg = "WNetOpenEnum failure, error=" + Result.ToString();
                    if (Result == WinAPIs.ERROR_EXTENDED_ERROR)
                    {
                        int dwBufSize = 512;
                        StringBuilder szDescription = new StringBuilder(dwBufSize);
                        StringBuilder szProvider = new StringBuilder(dwBufSize);
                        int ExtendedErrorCode = 0;
                        Msg += " (ERROR_EXTENDED_ERROR)";
                        Result = WinAPIs.WNetGetLastError(ref ExtendedErrorCode, szDescription, dwBufSize, szProvider, dwBufSize);
                        if (Result == 0)
                        {
                            Msg += ", Extended error code=" + ExtendedErrorCode.ToString();
                            Msg += ", " + szDescription.ToString();
                            Msg += ", Provider=" + szProvider.ToString();
                        }
                    }
                    // With no network at all, the list falls back to the current user alone
                    // without raising an error, and the method returns true if that changed it.
                    if (Result == 1222)     // ERROR_NO_NETWORK
                    {
                        // This is what we get if there are no network connections at all! It doesnt really need reporting.
                        ValueReturned = m_ConnectionsUsers != UserIdUppercase;
                        m_ConnectionsUsers = UserIdUppercase;
                    }
                    else
                    {
                        throw new SPIException(SPIBaseSource.cSPI, Msg);
                    }
                    return ValueReturned;
                }

                List<WinAPIs.NETRESOURCE> resources = new List<WinAPIs.NETRESOURCE>();

                // note: int (4 byte) triggers OOM exception on 64 bit O/S if 4Gb limit is passed
                // lng (8 byte) makes it work but not with MTA threading.
                int bufSize = 0x40 * 0x100;       // 16k
                ptrBase = cSPIW.SPI_MemoryAllocate(bufSize);

                while (true)
                {
                    // -1 asks WNetEnumResource for as many entries as fit in the buffer.
                    int EnumCount = -1;

                    Result = WinAPIs.WNetEnumResource(
                      hEnum,
                      ref EnumCount,
                      ptrBase,
                      ref bufSize);

                    // 259 (ERROR_NO_MORE_ITEMS) is the normal end of enumeration. Either code ends
                    // the loop and keeps the entries read so far.
                    if (Result == 234 ||        // ERROR_MORE_DATA
                        Result == 259)          // ERROR_NO_MORE_ITEMS
                    {
                        break;
                    }
                    if (Result != 0)
                    {
                        throw new SPIException(SPIBaseSource.cSPI, string.Format(@"WNetEnumResource Error={0} 0x{0:x}", Result));
                    }

                    if (SPIBaseSource.cSPI.cSPILog.LogIsActive)
                    {
                        SPIBaseSource.cSPI.cSPILog.InsertMsg("WNetEnumResource returned " + EnumCount.ToString() + " NETRESOURCE structures");
                    }

                    for (int i = 0; i < EnumCount; i++)
                    {
                        Resource = new WinAPIs.NETRESOURCE();
                        // Entries are packed as an array at the start of the buffer. Entry i is at
                        // offset i * Marshal.SizeOf(NETRESOURCE). PtrToStructure copies the
                        // strings into managed ones, so the buffer can be freed afterwards in the
                        // finally.
                        Resource = (WinAPIs.NETRESOURCE)Marshal.PtrToStructure(new IntPtr((long)ptrBase + (Marshal.SizeOf(Resource) * i)), typeof(WinAPIs.NETRESOURCE));

                        if (SPIBaseSource.cSPI.cSPILog.LogIsActive)
                        {
                            SPIBaseSource.cSPI.cSPILog.InsertMsg(Resource.ToString());
                        }
                        resources.Add(Resource);
                    }
                }

                foreach (WinAPIs.NETRESOURCE Res1 in resources)
                {
                    StringBuilder UserName = new StringBuilder(256);
                    int UserNameSize = 256;

                    // This can return WinAPIs.ERROR_NOT_CONNECTED for mapped drives which may or not be currently connected.
                    // this can return 1202 (bad network resource) for unmapped drives.   So do different things for those cases.

                    // Try using the local drive name if we have one, or the remote drive name if we dont have a local (mapped) one.
                    string ResourceName = Res1.lpLocalName;
                    // The mapped drive letter is preferred. Without one, the UNC name is used
                    // instead.
                    if (string.IsNullOrEmpty(ResourceName))
                    {
                        ResourceName = Res1.lpRemoteName;
                    }

                    Return = WinAPIs.WNetGetUser(ResourceName, UserName, ref UserNameSize);

                    if (SPIBaseSource.cSPI.cSPILog.LogIsActive)
                    {
                        SPIBaseSource.cSPI.cSPILog.InsertMsg(string.Format("WNetGetUser Result=0x{0:x}, ResourceName={1}, UserName={2}", Return, ResourceName, UserName.ToString()));
                    }

                    // Names are compared in upper case with the domain's last dotted suffix
                    // removed. Example: "DOM.CORP\USER1" becomes "DOM\USER1", and "A.B.CORP\U"
                    // becomes "A.B\U". Names without exactly one backslash are left as they are.
                    string TempUserName = (UserName.ToString()).ToUpperInvariant();
                    string[] UserNameParts = TempUserName.Split('\\');
                    if (UserNameParts.Count() == 2)
                    {
                        // remove suffix such as .CORP, which can vary depending on which machine is asking, so cant be used in a comparison.
                        int DotIdx = UserNameParts[0].LastIndexOf('.');
                        if (DotIdx != -1)
                        {
                            TempUserName = UserNameParts[0].Substring(0, DotIdx) + "\\" + UserNameParts[1];
                        }
                    }

                    // Duplicates are skipped and first-seen order is kept, so the current user
                    // stays at the front.
                    if (!ConnectionUserIds.Contains(TempUserName))
                    {
                        ConnectionUserIds.Add(TempUserName);
                    }
                }

                // if the collection arent the same, copy them over and set the flag for the caller
                string NewConnectionsUsers = string.Join(",", ConnectionUserIds.ToArray());
                // The comparison is order-sensitive. The same identities in a different order
                // count as a change.
                if (NewConnectionsUsers != m_ConnectionsUsers)
                {
                    m_ConnectionsUsers = NewConnectionsUsers;
                    ValueReturned = true;

                    if (SPIBaseSource.cSPI.cSPILog.LogIsActive)
                    {
                        SPIBaseSource.cSPI.cSPILog.InsertMsg(string.Format("g_ConnectionsUsers set to {0}", m_ConnectionsUsers));
                    }
                }
            }
            catch (Exception ex)
            {
                SPIBaseSource.SPI_AssertErrAttach(ex);
            }
            finally
            {
                // Both native resources are released whether enumeration succeeded, threw, or
                // returned early.
                if (ptrBase != IntPtr.Zero)
                {
                    cSPIW.SPI_MemoryFree(ref ptrBase);
                }
                if (hEnum != IntPtr.Zero)
                {
                    WinAPIs.WNetCloseEnum(hEnum);
                }
                SPIBaseSource.cSPI.SPIExit(Trace);
            }

            return ValueReturned;
        }

        /// <summary>
        /// Resends the subscription with the current identity list. Only servers with a live status
        /// connection and a running scheduler are resubscribed.
        /// </summary>
        public static void ReSubscribeToStatus()
        {
            int Trace = 0;

            try
            {
                Trace = SPIBaseSource.cSPI.SPIEnter("Globals.ReSubscribeToStatus", SPIBase.EnterExitTraceLevels.ENTEREXIT);

                foreach (SchedulerServiceItem TempServiceItem in g_Servers)
                {
                    if (TempServiceItem.ComService != null && (TempServiceItem.ComService.StatusConnected && TempServiceItem.SchedulerRunning))
                    {
                        // subscribe to the service
                        SubscribeRequest SubscribeData = new SubscribeRequest();
                        SubscribeData.DBGuid = Guid.Empty;  // all dbs
                        SubscribeData.DetailsNeeded = SubscribeRequest.StatusDetailFlags.LockStatuses | SubscribeRequest.StatusDetailFlags.NotifyMessages;   // Only things we actually want!
                        SubscribeData.JobId = Guid.Empty;  // all jobs
                        SubscribeData.RequestorGroups = "";   // this is returned to the caller, in their subscribe request, not by the subscription or subsequent calls

                        // UserId and Password were set when connection was estalished

                        // Use the current network connections to declare who the client represents so we can interrogate on lockStatus on their behalf.
                        SubscribeData.RequestorUserId = m_ConnectionsUsers;

                        // Clear any error message that might be remaining
                        TempServiceItem.ToolTipMessage = null;

                        TempServiceItem.ComService.StatusSubscribe(SubscribeData);
                    }
                }
            }
            catch (Exception ex)
            {
                SPIBaseSource.SPI_AssertErrAttach(ex);
            }
            finally
            {
                SPIBaseSource.cSPI.SPIExit(Trace);
            }
        }

        /// <summary>
        /// Bound to the lock window. It changes only inside the package handler, which always runs
        /// on the UI thread.
        /// </summary>
        private static ObservableCollection<LockStatusRec> _LockList = new ObservableCollection<LockStatusRec>();

        #endregion
    }
}
