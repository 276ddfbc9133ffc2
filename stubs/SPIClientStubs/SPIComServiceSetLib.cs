// Stand-in for the maker's SPIComServiceSetLib, which is not available: the client's view of the
// scheduler network (ComServiceSet with one ComServiceItem per server). The scheduler network is a
// server that is not rebuilt here, so this set answers from the communications configuration
// (ZalleRen's SPIComConfig): its items are the configured servers, discovery finds the servers of
// the shared configuration, and a scheduler's status is the StatusPackage kept in the file
// <ComputerName>.status.xml beside the configuration (as DataContractSerializer writes it), sent
// on subscribing and whenever that file changes. Only the members the tray client calls.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.Serialization;
using System.Xml;
using SPIFileIOShared;
using SPIStdBaseLib;
using SPIStdBaseWLib;
using SPIStdEnumLib;
using ZalleRen;

namespace SPIComServiceSetLib
{
    public delegate void AgentDiscoveredEventHandler(ComServiceItem ServiceItem);

    public delegate void ConnectionEstablishedEventHandler(ComServiceItem ServiceItem);

    public delegate void ConnectionLostEventHandler(ComServiceItem ServiceItem, SPIException exSPI, string ServiceName);

    public delegate void ConnectionRecoveredEventHandler(ComServiceItem ServiceItem, string ServiceName);

    public delegate void StatusPackagesEventHandler(StatusPackage[] StatusPackages, Guid ComServiceId);

    /// <summary>
    /// The servers the client knows, over one configuration. Events are raised on the thread that
    /// made the change, never while the set's lock is held.
    /// </summary>
    public sealed class ComServiceSet : IDisposable
    {
        private readonly object _Sync = new object();
        private readonly Dictionary<Guid, ComServiceItem> _ById = new Dictionary<Guid, ComServiceItem>();
        private readonly Dictionary<string, ComServiceItem> _ByName = new Dictionary<string, ComServiceItem>(StringComparer.OrdinalIgnoreCase);
        private SPIComConfig _Config;
        private volatile bool _Disposed;

        /// <summary>A set over an initialised configuration (InitServiceConfig done); the set disposes it.</summary>
        public ComServiceSet(SPIComConfig ComConfig)
        {
            if (ComConfig == null)
            {
                throw new ArgumentNullException(nameof(ComConfig));
            }
            _Config = ComConfig;
        }

        /// <summary>A server was found through discovery (a server of the shared configuration).</summary>
        public event AgentDiscoveredEventHandler AgentDiscovered;

        /// <summary>The set connected to a server (an item was made for a configured server).</summary>
        public event ConnectionEstablishedEventHandler ConnectionEstablished;

        /// <summary>The connection to a server ended (its server left the configuration).</summary>
        public event ConnectionLostEventHandler ConnectionLost;

#pragma warning disable CS0067 // raised only by a reachable scheduler network
        /// <summary>A lost connection came back. The configuration alone never brings one back, so this stand-in does not raise it.</summary>
        public event ConnectionRecoveredEventHandler ConnectionRecovered;
#pragma warning restore CS0067

        /// <summary>Status packages from a subscribed scheduler: its status file, on subscribing and when the file changes.</summary>
        public event StatusPackagesEventHandler StatusPackagesEvent;

        /// <summary>The configuration the set answers from.</summary>
        public SPIComConfig clsSPIComConfig
        {
            get
            {
                CheckNotDisposed();
                return _Config;
            }
        }

        /// <summary>The item with this id, or null when the set has none (any more).</summary>
        public ComServiceItem this[Guid ComServiceId]
        {
            get
            {
                lock (_Sync)
                {
                    ComServiceItem item;
                    return _ById.TryGetValue(ComServiceId, out item) ? item : null;
                }
            }
        }

        /// <summary>
        /// The item of a computer (names compare without case); a new one is made and connected,
        /// and ConnectionEstablished is raised for it.
        /// </summary>
        public ComServiceItem FindOrCreateServiceItem(string ComputerName, string AccessName, MFTEnums.AgentConfig_Flags ConfigFlags)
        {
            CheckNotDisposed();
            if (string.IsNullOrWhiteSpace(ComputerName))
            {
                throw new ArgumentException("A computer name is needed.", nameof(ComputerName));
            }
            int trace = Enter("ComServiceSet.FindOrCreateServiceItem " + ComputerName);
            try
            {
                bool created;
                ComServiceItem item = GetOrAdd(ComputerName.Trim(), AccessName ?? "", false, out created);
                Log(string.Format("{0} {1}, ConfigFlags={2}", created ? "Connected to" : "Found", item.DisplayName(), ConfigFlags));
                if (created)
                {
                    OnConnectionEstablished(item);
                }
                return item;
            }
            finally
            {
                Exit(trace);
            }
        }

        /// <summary>
        /// The items that have a scheduler. Configured servers marked as having a scheduler get an
        /// item (raising ConnectionEstablished when new). With DiscoverOtherServices set on the
        /// local computer's configuration, the servers of the shared configuration are found too
        /// (raising AgentDiscovered when new). Items whose server left the configuration are
        /// dropped, raising ConnectionLost.
        /// </summary>
        public List<ComServiceItem> LocateSchedulers()
        {
            CheckNotDisposed();
            int trace = Enter("ComServiceSet.LocateSchedulers");
            try
            {
                List<ServiceConfig> configs = _Config.ServiceConfigList();
                bool discover = configs.Any(sc => IsLocalComputer(sc.ComputerName) && sc.DiscoverOtherServices);
                var schedulers = new List<ComServiceItem>();
                var established = new List<ComServiceItem>();
                var discovered = new List<ComServiceItem>();
                var configuredNames = new HashSet<string>(StringComparer.OrdinalIgnoreCase);

                foreach (ServiceConfig sc in configs)
                {
                    configuredNames.Add(sc.ComputerName);
                    bool shared = sc.DBGUID == _Config.RemoteDBGuid;
                    ComServiceItem item;
                    lock (_Sync)
                    {
                        _ByName.TryGetValue(sc.ComputerName, out item);
                    }
                    if (item == null)
                    {
                        // Only schedulers are looked for; a shared server only when discovering.
                        if (!sc.HasScheduler || (shared && !discover))
                        {
                            continue;
                        }
                        bool created;
                        item = GetOrAdd(sc.ComputerName, "", shared, out created);
                        if (created)
                        {
                            (shared ? discovered : established).Add(item);
                        }
                    }
                    if (item.HasSchedulerIn(sc) && !schedulers.Contains(item))
                    {
                        schedulers.Add(item);
                    }
                }

                List<ComServiceItem> removed;
                lock (_Sync)
                {
                    removed = _ByName.Values.Where(i => !configuredNames.Contains(i.ComServerName)).ToList();
                    foreach (ComServiceItem item in removed)
                    {
                        _ByName.Remove(item.ComServerName);
                        _ById.Remove(item.ComServiceId);
                    }
                }

                Log(string.Format("LocateSchedulers: Discover={0}, schedulers: {1}", discover,
                    string.Join(", ", schedulers.Select(i => i.DisplayName()))));

                foreach (ComServiceItem item in removed)
                {
                    OnConnectionLost(item, new SPIException(SPIBaseSource.cSPI, this, 0,
                        string.Format("{0} is no longer in the configuration; its connection is closed.", item.DisplayName()),
                        SPIBase.EventSeverity.Error, SPIBase.EventCategory.Configuration));
                }
                foreach (ComServiceItem item in established)
                {
                    OnConnectionEstablished(item);
                }
                foreach (ComServiceItem item in discovered)
                {
                    OnAgentDiscovered(item);
                }
                return schedulers;
            }
            finally
            {
                Exit(trace);
            }
        }

        /// <summary>Drops every item and the configuration; the events are no longer raised.</summary>
        public void Dispose()
        {
            SPIComConfig config;
            lock (_Sync)
            {
                if (_Disposed)
                {
                    return;
                }
                _Disposed = true;
                foreach (ComServiceItem item in _ById.Values)
                {
                    item.Close();
                }
                _ById.Clear();
                _ByName.Clear();
                config = _Config;
                _Config = null;
            }
            AgentDiscovered = null;
            ConnectionEstablished = null;
            ConnectionLost = null;
            ConnectionRecovered = null;
            StatusPackagesEvent = null;
            config?.Dispose();
        }

        // The configured service config of a computer, or null.
        internal ServiceConfig FindServiceConfig(string computerName)
        {
            SPIComConfig config = _Config;
            if (config == null)
            {
                return null;
            }
            return config.ServiceConfigList().FirstOrDefault(sc => string.Equals(sc.ComputerName, computerName, StringComparison.OrdinalIgnoreCase));
        }

        private ComServiceItem GetOrAdd(string computerName, string accessName, bool autoDiscovered, out bool created)
        {
            lock (_Sync)
            {
                CheckNotDisposed();
                ComServiceItem item;
                if (_ByName.TryGetValue(computerName, out item))
                {
                    created = false;
                    return item;
                }
                item = new ComServiceItem(this, computerName, accessName, autoDiscovered, _Config.FindOrCreateComputerConfig(computerName));
                _ByName.Add(computerName, item);
                _ById.Add(item.ComServiceId, item);
                created = true;
                return item;
            }
        }

        private static bool IsLocalComputer(string computerName)
        {
            return string.Equals(computerName, MachineName.LocalMachine.ComputerName, StringComparison.OrdinalIgnoreCase);
        }

        private void OnAgentDiscovered(ComServiceItem item)
        {
            if (_Disposed) return;
            Log("AgentDiscovered " + item.DisplayName());
            AgentDiscovered?.Invoke(item);
        }

        private void OnConnectionEstablished(ComServiceItem item)
        {
            if (_Disposed) return;
            Log("ConnectionEstablished " + item.DisplayName());
            ConnectionEstablished?.Invoke(item);
        }

        internal void OnStatusPackage(StatusPackage package, Guid comServiceId)
        {
            if (_Disposed) return;
            StatusPackagesEvent?.Invoke(new[] { package }, comServiceId);
        }

        private void OnConnectionLost(ComServiceItem item, SPIException reason)
        {
            if (_Disposed) return;
            item.Close();
            Log("ConnectionLost " + item.DisplayName());
            SPIComConfig config = _Config;
            ConnectionLost?.Invoke(item, reason, config != null ? config.ServiceName_StatusService : "");
        }

        private void CheckNotDisposed()
        {
            if (_Disposed)
            {
                throw new ObjectDisposedException(nameof(ComServiceSet));
            }
        }

        internal static int Enter(string name)
        {
            SPIBase spi = SPIBaseSource.cSPI;
            return spi == null ? 0 : spi.SPIEnter(name, SPIBase.EnterExitTraceLevels.ENTEREXIT);
        }

        internal static void Exit(int trace)
        {
            SPIBase spi = SPIBaseSource.cSPI;
            if (spi != null) spi.SPIExit(trace);
        }

        internal static void Log(string text)
        {
            SPIBase spi = SPIBaseSource.cSPI;
            if (spi != null && spi.cSPILog.LogIsActive) spi.cSPILog.InsertMsg(text);
        }
    }

    /// <summary>
    /// One server of the set. Whether it has a scheduler is read from its configuration each time
    /// (its ServiceConfig's flags, or its ComputerConfig's when it has no ServiceConfig).
    /// </summary>
    public sealed class ComServiceItem
    {
        private readonly ComServiceSet _Set;
        private readonly string _AccessName;
        private volatile bool _StatusConnected;
        private readonly object _Sync = new object();
        private FileSystemWatcher _StatusWatcher;

        internal ComServiceItem(ComServiceSet set, string computerName, string accessName, bool autoDiscovered, ComputerConfig computerConfig)
        {
            _Set = set;
            ComServerName = computerName;
            _AccessName = accessName ?? "";
            AutoDiscovered = autoDiscovered;
            ComputerConfig = computerConfig;
            ComServiceId = Guid.NewGuid();
        }

        /// <summary>The item's id in its set (the ComServiceId of status packages).</summary>
        public Guid ComServiceId { get; }

        /// <summary>The server's computer name.</summary>
        public string ComServerName { get; }

        /// <summary>True when the item was found through discovery rather than configured.</summary>
        public bool AutoDiscovered { get; }

        /// <summary>The configuration's view of the server's computer.</summary>
        public ComputerConfig ComputerConfig { get; }

        /// <summary>True while a status subscription to the server's scheduler is live.</summary>
        public bool StatusConnected => _StatusConnected;

        public bool HasScheduler => HasSchedulerIn(_Set.FindServiceConfig(ComServerName));

        internal bool HasSchedulerIn(ServiceConfig serviceConfig)
        {
            if (serviceConfig != null)
            {
                return serviceConfig.HasScheduler;
            }
            return ComputerConfig != null && ComputerConfig.HasScheduler;
        }

        /// <summary>The name shown to the user: the computer name, with the access name when there is one.</summary>
        public string DisplayName()
        {
            return _AccessName.Length == 0 ? ComServerName : ComServerName + " (" + _AccessName + ")";
        }

        /// <summary>
        /// Subscribes to the status of the server's scheduler: StatusConnected becomes true, the
        /// status file is sent and then watched. A server without a scheduler throws an
        /// SPIException and StatusConnected stays false.
        /// </summary>
        public void StatusSubscribe(SubscribeRequest Request)
        {
            if (Request == null)
            {
                throw new ArgumentNullException(nameof(Request));
            }
            int trace = ComServiceSet.Enter("ComServiceItem.StatusSubscribe " + DisplayName());
            try
            {
                ComServiceSet.Log(Request.ToString());
                if (!HasScheduler)
                {
                    _StatusConnected = false;
                    throw new SPIException(SPIBaseSource.cSPI, this, 0,
                        string.Format("{0} has no scheduler: there is no status to subscribe to.", DisplayName()),
                        SPIBase.EventSeverity.Error, SPIBase.EventCategory.GENERIC);
                }
                string path = Path.Combine(Path.GetDirectoryName(_Set.clsSPIComConfig.ConfigPath), ComServerName + ".status.xml");
                lock (_Sync)
                {
                    if (_StatusWatcher == null)
                    {
                        _StatusWatcher = new FileSystemWatcher(Path.GetDirectoryName(path), Path.GetFileName(path));
                        _StatusWatcher.Changed += (sender, e) => SendStatus(path);
                        _StatusWatcher.Renamed += (sender, e) => SendStatus(path);
                        _StatusWatcher.EnableRaisingEvents = true;
                    }
                }
                _StatusConnected = true;
                SendStatus(path);
            }
            finally
            {
                ComServiceSet.Exit(trace);
            }
        }

        // Reads the status file and raises it as a package; no file, or one that cannot be read, sends nothing.
        private void SendStatus(string path)
        {
            if (!_StatusConnected || !File.Exists(path))
            {
                return;
            }
            StatusPackage package;
            try
            {
                using (FileStream stream = File.OpenRead(path))
                {
                    package = (StatusPackage)new DataContractSerializer(typeof(StatusPackage)).ReadObject(stream);
                }
            }
            catch (Exception ex) when (ex is IOException || ex is UnauthorizedAccessException || ex is SerializationException || ex is XmlException)
            {
                ComServiceSet.Log(string.Format("The status of {0} cannot be read from {1}: {2}", DisplayName(), path, ex.Message));
                return;
            }
            _Set.OnStatusPackage(package, ComServiceId);
        }

        internal void Close()
        {
            _StatusConnected = false;
            lock (_Sync)
            {
                _StatusWatcher?.Dispose();
                _StatusWatcher = null;
            }
        }

        public override string ToString()
        {
            return DisplayName();
        }
    }
}
