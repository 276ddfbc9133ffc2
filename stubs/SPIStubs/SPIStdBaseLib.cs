// Stand-in for the maker's SPIStdBaseLib, which is not available: only the members this project
// calls. SPIBase carries the program's identity, the enter/exit trace and the trace file (cSPILog);
// SPIBaseSource holds the shared instance and the message table (Messages.txt, embedded).
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Text;
using System.Threading;

namespace SPIStdBaseLib
{
    public class SPIBase : IDisposable
    {
        public enum ProductIds
        {
            None = 0,
            ProductR = 1,
            ProductRocessorEx = 2,
            ProductRocessorEx8 = 3,
            ProductD = 4,
            ProductD9 = 5,
            ProductU = 6,
            SPI_Collector = 7,
            SPI_CollectorNOPEM = 8,
            SelveNiaCollector = 9,
            SPI_Analyzer = 10,
            SPI_AnalyzerNOPEM = 11,
            SelveNiaAnalyzer = 12,
            SPI_QS = 13,
            SPI_ChangeCalendar = 14,
            SelveNiaData = 15,
            SPI_PEMClient = 16,
            GetSystemHealth = 17,
            // Not named by the code: one product for each remaining category, so that every
            // category the code tests can be reached through ProductCategoryFromId.
            Hub = 18,
            MFTAgent = 19,
            SCAgent = 20,
            cSPIAddIn = 21,
            ConnectUltra = 22,
            FSC = 23,
        }

        public enum ProductCategories
        {
            General = 0,
            SPI_Collector = 1,
            SPI_Analyzer = 2,
            MFT = 3,
            MFTAgent = 4,
            SCAgent = 5,
            Hub = 6,
            cSPIAddIn = 7,
            ConnectUltra = 8,
            FSC = 9,
        }

        public enum SPIProgramIds
        {
            None = 0,
            _SPIE_SPI_PROGID_SYNC = 1,
            SPIProgramLockStatus = _SPIE_SPI_PROGID_SYNC,
            _SPIE_SPI_PROGID_PCCONFIG = 2,
            _SPIE_SPI_PROGID_LICENSETESTCONTROL = 3,
            ComService = 4,
            ConnectUltra_client = 5,
            ConnectUltra_server = 6,
            FSC = 7,
            FSN = 8,
            MFTWCFServiceDB = 9,
            MFTWCFUnitTestsDB = 10,
            cSPIAnalyst = 11,
            cSPIAnalystWin = 12,
            cSPIAnalystXL = 13,
            cSPIMD5 = 14,
        }

        public enum EnterExitTraceLevels
        {
            Minimum = 1,
            Low = 2,
            Normal = 3,
            Entry = 4,
            ENTEREXIT = 5,
            Detail = 6,
            Debug = 7,
            Loops = 8,
        }

        public enum EventSeverity
        {
            None = 0,
            Error = 70,
            ERRInternal0 = 80,
        }

        public enum EventCategory
        {
            None = 0,
            GENERIC = 1,
            Configuration = 2,
        }

        // A value of the AgentConfigs.BindingType column outside every MFTEnums.BindingTypes value.
        public enum tBindingType
        {
            OtherAgent = 1001,
        }

        [Flags]
        public enum EventLogDetailLevels
        {
            ConfigSetting = 128,
        }

        // Bits of the AgentConfigs.Flags column, apart from the MFTEnums.AgentConfig_Flags bits.
        [Flags]
        public enum Flag
        {
            HasService = 65536,
            BindingTypeListener = 131072,
        }

        public static readonly DateTime DBDateZero = new DateTime(1900, 1, 1, 0, 0, 0, DateTimeKind.Utc);

        private sealed class EnterRecord
        {
            public string Name;
            public long Start;
            public int Depth;
        }

        [ThreadStatic] private static int t_Depth;
        private int _LastToken;
        private readonly ConcurrentDictionary<int, EnterRecord> _OpenEnters = new ConcurrentDictionary<int, EnterRecord>();
        private readonly string _ProgramName;
        private readonly string _ProductVersion;
        private readonly string _FileVersion;

        public SPIBase(string programName, ProductIds productId = ProductIds.None, string productVersion = null,
                       string fileVersion = null, bool interactive = false, SPIProgramIds programId = SPIProgramIds.None)
        {
            _ProgramName = string.IsNullOrEmpty(programName) ? "SPIProgram" : programName;
            SPI_ProductId = productId;
            SPIProgramId = programId;
            IsInteractive = interactive;
            _ProductVersion = string.IsNullOrEmpty(productVersion) ? "1.0.0.0" : productVersion;
            _FileVersion = string.IsNullOrEmpty(fileVersion) ? _ProductVersion : fileVersion;
            cSPILog = new SPILogV2(this);
        }

        public string ProgramName => _ProgramName;
        public string ProductVersion => _ProductVersion;
        public string FileVersion => _FileVersion;
        public bool IsInteractive { get; }
        public bool DebugMode { get; set; }
        public ProductIds SPI_ProductId { get; }
        public SPIProgramIds SPIProgramId { get; }
        public ProductCategories ProductCategory => ProductCategoryFromId(SPI_ProductId);
        public bool IsMFT => ProductCategory == ProductCategories.MFT || ProductCategory == ProductCategories.MFTAgent;
        public SPILogV2 cSPILog { get; }

        public ProductCategories ProductCategoryFromId(ProductIds productId)
        {
            switch (productId)
            {
                case ProductIds.SPI_Collector:
                case ProductIds.SPI_CollectorNOPEM:
                case ProductIds.SelveNiaCollector:
                    return ProductCategories.SPI_Collector;
                case ProductIds.SPI_Analyzer:
                case ProductIds.SPI_AnalyzerNOPEM:
                case ProductIds.SelveNiaAnalyzer:
                    return ProductCategories.SPI_Analyzer;
                case ProductIds.ProductU: return ProductCategories.MFT;
                case ProductIds.MFTAgent: return ProductCategories.MFTAgent;
                case ProductIds.SCAgent: return ProductCategories.SCAgent;
                case ProductIds.Hub: return ProductCategories.Hub;
                case ProductIds.cSPIAddIn: return ProductCategories.cSPIAddIn;
                case ProductIds.ConnectUltra: return ProductCategories.ConnectUltra;
                case ProductIds.FSC: return ProductCategories.FSC;
                default: return ProductCategories.General;
            }
        }

        // Prefix that keeps the service and trace names of different products apart.
        public string ProductTracePrefixFromId(ProductIds productId)
        {
            return productId == ProductIds.None ? "" : productId.ToString() + "_";
        }

        public string ProductTracePrefix => ProductTracePrefixFromId(SPI_ProductId);

        // Registry key below HKEY_CURRENT_USER for this program and its major.minor version.
        public string ProductRegBaseKeyWithVer
        {
            get
            {
                Version v;
                string ver = Version.TryParse(_ProductVersion, out v) ? v.Major + "." + v.Minor : _ProductVersion;
                return @"Software\BravaDor\" + _ProgramName + @"\" + ver;
            }
        }

        public int SPIEnter(string name, EnterExitTraceLevels level = EnterExitTraceLevels.Normal)
        {
            int token = Interlocked.Increment(ref _LastToken);
            if (token == 0) token = Interlocked.Increment(ref _LastToken);
            if (cSPILog.LogIsActive)
            {
                var rec = new EnterRecord { Name = name, Start = Stopwatch.GetTimestamp(), Depth = t_Depth++ };
                _OpenEnters[token] = rec;
                cSPILog.InsertMsg(new string(' ', 2 * rec.Depth) + "Enter " + name);
            }
            return token;
        }

        public void SPIExit(int token)
        {
            EnterRecord rec;
            if (token == 0 || !_OpenEnters.TryRemove(token, out rec)) return;
            if (t_Depth > 0) t_Depth--;
            double ms = (Stopwatch.GetTimestamp() - rec.Start) * 1000.0 / Stopwatch.Frequency;
            cSPILog.InsertMsg(new string(' ', 2 * rec.Depth) + "Exit " + rec.Name + " (" + ms.ToString("0.0") + " ms)");
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void TraceDLLVersion()
        {
            if (!cSPILog.LogIsActive) return;
            Assembly asm = Assembly.GetCallingAssembly();
            var fv = asm.GetCustomAttribute<AssemblyFileVersionAttribute>();
            cSPILog.InsertMsg(string.Format("{0} Version={1}, FileVersion={2}, Location={3}", asm.GetName().Name,
                asm.GetName().Version, fv != null ? fv.Version : "", asm.Location));
        }

        // Folder part of a file path; with withSeparator the result ends with a separator.
        public string SPI_GetDirFromPath(string path, bool withSeparator)
        {
            if (string.IsNullOrEmpty(path)) return "";
            string dir = Path.GetDirectoryName(path) ?? "";
            return withSeparator && dir.Length > 0 ? SPI_BackslashAtEnd(dir, Path.DirectorySeparatorChar.ToString()) : dir;
        }

        // Ends the path with the separator. A path that already ends with a directory separator is
        // left alone, and where "\" is no directory separator (Unix) the platform's one is used.
        public string SPI_BackslashAtEnd(string path, string separator)
        {
            if (string.IsNullOrEmpty(separator)) separator = Path.DirectorySeparatorChar.ToString();
            if (separator == "\\" && Path.DirectorySeparatorChar != '\\') separator = Path.DirectorySeparatorChar.ToString();
            path = path ?? "";
            if (path.EndsWith(separator) || path.EndsWith(Path.DirectorySeparatorChar.ToString())
                || path.EndsWith(Path.AltDirectorySeparatorChar.ToString()))
                return path;
            return path + separator;
        }

        public string GetOperatingSystemName(int major, int minor, bool cloud)
        {
            string name;
            switch (major * 100 + minor)
            {
                case 500: name = "Windows 2000"; break;
                case 501: name = "Windows XP"; break;
                case 502: name = "Windows Server 2003"; break;
                case 600: name = "Windows Vista / Server 2008"; break;
                case 601: name = "Windows 7 / Server 2008 R2"; break;
                case 602: name = "Windows 8 / Server 2012"; break;
                case 603: name = "Windows 8.1 / Server 2012 R2"; break;
                case 1000: name = "Windows 10 / 11 / Server 2016 or later"; break;
                default: name = major == 0 && minor == 0 ? "Unknown operating system" : string.Format("Windows {0}.{1}", major, minor); break;
            }
            return cloud ? name + " (cloud)" : name;
        }

        // Records an error in the trace (when it is active). Never throws.
        public void SPI_ErrAttach(int errNumber = 0, string errText = "", bool assert = false, int errLine = -1,
                                  bool notify = false, EventSeverity severity = EventSeverity.None,
                                  EventCategory category = EventCategory.None, Exception ex = null, string source = "")
        {
            try
            {
                if (!cSPILog.LogIsActive) return;
                var sb = new StringBuilder("ERROR");
                if (errNumber != 0) sb.Append(" #").Append(errNumber);
                if (!string.IsNullOrEmpty(errText)) sb.Append(": ").Append(errText);
                if (errLine >= 0) sb.Append(" (line ").Append(errLine).Append(')');
                if (severity != EventSeverity.None) sb.Append(", Severity=").Append(severity);
                if (category != EventCategory.None) sb.Append(", Category=").Append(category);
                if (assert) sb.Append(", assert");
                if (notify) sb.Append(", notify");
                if (!string.IsNullOrEmpty(source)) sb.Append(", Source=").Append(source);
                if (ex != null)
                {
                    sb.AppendLine().Append(ex.GetType().FullName).Append(": ").Append(SPIException.SPI_ExceptionMessage(ex));
                    if (ex.StackTrace != null) sb.AppendLine().Append(ex.StackTrace);
                }
                cSPILog.InsertMsg(sb.ToString());
            }
            catch
            {
                // Recording an error must never raise another one.
            }
        }

        public void Dispose()
        {
            cSPILog.LogStop();
        }

        // The trace file. Lines are written only while the log is started; thread-safe.
        public sealed class SPILogV2
        {
            [Flags]
            public enum LogDetailLevels
            {
                ConfigPkgs = 128,
            }

            private readonly SPIBase _Owner;
            private readonly object _Sync = new object();
            private volatile StreamWriter _Writer;
            private string _LogFolder = "";

            internal SPILogV2(SPIBase owner)
            {
                _Owner = owner;
            }

            public bool LogIsActive => _Writer != null;
            public int DetailLevel { get; set; }
            public string LogFileNamePrefix { get; set; } = "";
            public bool StartFileNameWithDate { get; set; } = true;

            // Folder of the trace file; empty means the temp folder. A running log moves at once.
            public string LogFolder
            {
                get { return _LogFolder; }
                set
                {
                    lock (_Sync)
                    {
                        _LogFolder = value ?? "";
                        if (_Writer != null)
                        {
                            LogStop();
                            LogStart(true, false);
                        }
                    }
                }
            }

            public void LogStart(bool append, bool writeHeader)
            {
                lock (_Sync)
                {
                    if (_Writer != null) return;
                    string folder = _LogFolder.Length > 0 ? _LogFolder : Path.GetTempPath();
                    string prefix = string.IsNullOrEmpty(LogFileNamePrefix) ? _Owner.ProgramName : LogFileNamePrefix;
                    string file = (StartFileNameWithDate ? DateTime.Now.ToString("yyyyMMdd") + "_" : "") + prefix + ".log";
                    try
                    {
                        Directory.CreateDirectory(folder);
                        string path = Path.Combine(folder, file);
                        var fs = new FileStream(path, append ? FileMode.Append : FileMode.Create, FileAccess.Write, FileShare.ReadWrite);
                        _Writer = new StreamWriter(fs, new UTF8Encoding(false)) { AutoFlush = true };
                    }
                    catch (Exception ex)
                    {
                        Trace.WriteLine("Trace file could not be opened in " + folder + ": " + ex.Message);
                        return;
                    }
                    if (writeHeader)
                        InsertMsg(string.Format("Trace started: {0} {1} (file {2}), Product={3}, Program={4}, Machine={5}, Process={6}",
                            _Owner.ProgramName, _Owner.ProductVersion, _Owner.FileVersion, _Owner.SPI_ProductId,
                            _Owner.SPIProgramId, Environment.MachineName, Process.GetCurrentProcess().Id));
                }
            }

            public void LogStop()
            {
                lock (_Sync)
                {
                    if (_Writer == null) return;
                    try { _Writer.Dispose(); } catch { }
                    _Writer = null;
                }
            }

            public void InsertMsg(string message)
            {
                InsertMsg(message, true, true);
            }

            public void InsertMsg(string message, bool timeStamp)
            {
                InsertMsg(message, timeStamp, true);
            }

            public void InsertMsg(string message, bool timeStamp, bool threadInfo)
            {
                if (_Writer == null) return;
                var sb = new StringBuilder(64 + (message ?? "").Length);
                if (timeStamp) sb.Append(DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff")).Append(' ');
                if (threadInfo)
                {
                    Thread t = Thread.CurrentThread;
                    sb.Append('[').Append(t.ManagedThreadId);
                    if (!string.IsNullOrEmpty(t.Name)) sb.Append(' ').Append(t.Name);
                    sb.Append("] ");
                }
                sb.Append(message);
                lock (_Sync)
                {
                    if (_Writer == null) return;
                    try { _Writer.WriteLine(sb.ToString()); } catch { }
                }
            }
        }
    }

    public static class SPIBaseSource
    {
        // The program's shared SPIBase; assigned by the program (or by SPIComConfig's constructor).
        public static SPIBase cSPI;

        // Set once the configuration is initialised (SPIComConfig.InitServiceConfig).
        public static bool IsSPICommonInitialized { get; set; }

        private static Dictionary<int, string> s_Messages;
        private static readonly object s_MessagesSync = new object();

        // Text of a message id from the embedded table Messages.txt ("id<TAB>text", \n = newline).
        public static string SPI_Msg(int id)
        {
            Dictionary<int, string> table = s_Messages;
            if (table == null)
            {
                lock (s_MessagesSync)
                {
                    if (s_Messages == null) s_Messages = LoadMessages();
                    table = s_Messages;
                }
            }
            string text;
            return table.TryGetValue(id, out text) ? text : "Message " + id;
        }

        private static Dictionary<int, string> LoadMessages()
        {
            var table = new Dictionary<int, string>();
            using (Stream s = typeof(SPIBaseSource).Assembly.GetManifestResourceStream("SPIStubs.Messages.txt"))
            {
                if (s == null) return table;
                using (var reader = new StreamReader(s, Encoding.UTF8))
                {
                    string line;
                    while ((line = reader.ReadLine()) != null)
                    {
                        if (line.Length == 0 || line[0] == '#') continue;
                        int tab = line.IndexOf('\t');
                        int id;
                        if (tab <= 0 || !int.TryParse(line.Substring(0, tab).Trim(), out id)) continue;
                        table[id] = line.Substring(tab + 1).Replace("\\n", "\n");
                    }
                }
            }
            return table;
        }

        // Records the exception in the trace of cSPI. Never throws.
        public static void SPI_AssertErrAttach(Exception ex, string caption = "", string extra = "")
        {
            SPIBase spi = cSPI;
            if (spi != null)
                spi.SPI_ErrAttach(0, caption, true, -1, false, SPIBase.EventSeverity.None, SPIBase.EventCategory.None, ex, extra);
            else
                Trace.WriteLine("SPI_AssertErrAttach: " + SPIException.SPI_ExceptionMessage(ex));
        }

        // Records the exception with a message meant for the user in the trace. Never throws.
        public static void SPI_AssertNotify(Exception ex, string message, string caption)
        {
            SPIBase spi = cSPI;
            string text = string.IsNullOrEmpty(caption) ? message : caption + ": " + message;
            if (spi != null)
                spi.SPI_ErrAttach(0, text, true, -1, true, SPIBase.EventSeverity.None, SPIBase.EventCategory.None, ex, "");
            else
                Trace.WriteLine("SPI_AssertNotify: " + text + " " + SPIException.SPI_ExceptionMessage(ex));
        }

        // Product version of the program (entry assembly, else the caller).
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static string SPI_ProductVersion()
        {
            Assembly asm = Assembly.GetEntryAssembly() ?? Assembly.GetCallingAssembly();
            var info = asm.GetCustomAttribute<AssemblyInformationalVersionAttribute>();
            return info != null && info.InformationalVersion.Length > 0 ? info.InformationalVersion : asm.GetName().Version.ToString();
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static string SPI_AssemblyFileVersion()
        {
            Assembly asm = Assembly.GetEntryAssembly() ?? Assembly.GetCallingAssembly();
            var fv = asm.GetCustomAttribute<AssemblyFileVersionAttribute>();
            return fv != null && fv.Version.Length > 0 ? fv.Version : asm.GetName().Version.ToString();
        }
    }

    [Serializable]
    public class SPIException : Exception
    {
        public SPIException(SPIBase spi, object source, int errNumber, string message,
                            SPIBase.EventSeverity severity, SPIBase.EventCategory category, string details = "")
            : base(message)
        {
            ErrNumber = errNumber;
            Severity = severity;
            Category = category;
            Details = details ?? "";
            if (source != null) Source = source as string ?? source.GetType().Name;
        }

        public SPIException(SPIBase spi, string message) : base(message)
        {
            Details = "";
        }

        public int ErrNumber { get; }
        public SPIBase.EventSeverity Severity { get; }
        public SPIBase.EventCategory Category { get; }
        public string Details { get; }

        // The message with the messages of its inner exceptions, one per line.
        public static string SPI_ExceptionMessage(Exception ex)
        {
            var parts = new List<string>();
            for (Exception e = ex; e != null; e = e.InnerException)
            {
                string m = e.Message;
                var spiEx = e as SPIException;
                if (spiEx != null && spiEx.Details.Length > 0) m += " " + spiEx.Details;
                if (!parts.Contains(m)) parts.Add(m);
            }
            return string.Join(Environment.NewLine, parts);
        }
    }

    // Reader/writer lock of the configuration. Both kinds take one re-entrant exclusive lock, so a
    // thread that holds a read lock can take the write lock, and readers exclude writers.
    public sealed class SPIReaderWriterLockSlim
    {
        internal readonly object Sync = new object();
        internal volatile string Owner;
        internal int Depth;

        public SPIReaderWriterLockSlim(string name, LockRecursionPolicy recursionPolicy)
        {
            Name = name ?? "";
            RecursionPolicy = recursionPolicy;
        }

        public string Name { get; }
        public LockRecursionPolicy RecursionPolicy { get; }
        public bool TraceReadLocks { get; set; }
        public bool TraceWriteLocks { get; set; }
    }

    // Holds a lock of an SPIReaderWriterLockSlim until disposed.
    public sealed class SPIReaderWriterWait : IDisposable
    {
        private SPIReaderWriterLockSlim _Lock;
        private readonly bool _Write;

        private SPIReaderWriterWait(SPIReaderWriterLockSlim lck, bool write)
        {
            if (lck == null) throw new ArgumentNullException(nameof(lck));
            if (lck.RecursionPolicy == LockRecursionPolicy.NoRecursion && Monitor.IsEntered(lck.Sync))
                throw new LockRecursionException("Recursive entry of lock " + lck.Name + " is not allowed.");
            bool trace = write ? lck.TraceWriteLocks : lck.TraceReadLocks;
            string kind = write ? "write" : "read";
            if (!Monitor.TryEnter(lck.Sync))
            {
                if (trace) Log(string.Format("Waiting for {0} lock {1}, held by {2}", kind, lck.Name, lck.Owner));
                Monitor.Enter(lck.Sync);
            }
            if (lck.Depth++ == 0) lck.Owner = ThreadText();
            _Lock = lck;
            _Write = write;
            if (trace) Log(string.Format("Acquired {0} lock {1} (depth {2})", kind, lck.Name, lck.Depth));
        }

        public static SPIReaderWriterWait CreateReadLock(SPIReaderWriterLockSlim lck)
        {
            return new SPIReaderWriterWait(lck, false);
        }

        public static SPIReaderWriterWait CreateWriteLock(SPIReaderWriterLockSlim lck)
        {
            return new SPIReaderWriterWait(lck, true);
        }

        public void Dispose()
        {
            SPIReaderWriterLockSlim lck = Interlocked.Exchange(ref _Lock, null);
            if (lck == null) return;
            bool trace = _Write ? lck.TraceWriteLocks : lck.TraceReadLocks;
            if (--lck.Depth == 0) lck.Owner = null;
            if (trace) Log(string.Format("Released {0} lock {1}", _Write ? "write" : "read", lck.Name));
            Monitor.Exit(lck.Sync);
        }

        internal static string ThreadText()
        {
            Thread t = Thread.CurrentThread;
            return string.IsNullOrEmpty(t.Name) ? "thread " + t.ManagedThreadId : t.Name + " (" + t.ManagedThreadId + ")";
        }

        internal static void Log(string text)
        {
            SPIBase spi = SPIBaseSource.cSPI;
            if (spi != null && spi.cSPILog.LogIsActive) spi.cSPILog.InsertMsg(text);
        }
    }

    // A re-entrant, thread-owned mutual exclusion like a local Mutex, tracing waits and releases.
    public sealed class SPIMutexTraced
    {
        private readonly object _Sync = new object();

        public SPIMutexTraced(string name)
        {
            Name = name ?? "";
        }

        public string Name { get; }

        public bool WaitOne()
        {
            return WaitOne(Timeout.Infinite);
        }

        public bool WaitOne(int millisecondsTimeout)
        {
            bool got = Monitor.TryEnter(_Sync, millisecondsTimeout);
            SPIReaderWriterWait.Log(string.Format("Mutex {0} {1} by {2}", Name, got ? "acquired" : "not acquired (timeout)",
                SPIReaderWriterWait.ThreadText()));
            return got;
        }

        public void ReleaseMutex()
        {
            Monitor.Exit(_Sync);
            SPIReaderWriterWait.Log(string.Format("Mutex {0} released by {1}", Name, SPIReaderWriterWait.ThreadText()));
        }
    }
}
