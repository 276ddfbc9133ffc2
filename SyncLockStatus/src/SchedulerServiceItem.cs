using System;
using System.ComponentModel;
using SPIComServiceSetLib;
using ZalleRen;

namespace SyncLockStatus
{
    /// <summary>
    /// A server in the client's servers list (Globals.g_Servers): its stored configuration, its
    /// item in the scheduler network, what has been reported to the user about it, and its status
    /// text. Sorted by computer name; notifies so the grid follows.
    /// </summary>
    public class SchedulerServiceItem : INotifyPropertyChanged, IComparable<SchedulerServiceItem>, IComparable
    {
        private string _ToolTipMessage;
        private bool _Licensed;
        private bool _ReportedAsConnected;
        private bool _ReportedAsError;

        public SchedulerServiceItem(ServiceConfig ServiceConfig, ComServiceItem ComService)
        {
            this.ServiceConfig = ServiceConfig;
            this.ComService = ComService ?? throw new ArgumentNullException(nameof(ComService));
        }

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>The server's stored configuration.</summary>
        public ServiceConfig ServiceConfig { get; }

        /// <summary>The server's item in the scheduler network.</summary>
        public ComServiceItem ComService { get; }

        public string ComputerName => ComService.ComServerName ?? ServiceConfig?.ComputerName ?? "";

        /// <summary>The status text shown for the server (connected, the last error, an admin message...).</summary>
        public string ToolTipMessage
        {
            get { return _ToolTipMessage; }
            set
            {
                if (value == _ToolTipMessage) return;
                _ToolTipMessage = value;
                OnPropertyChanged(nameof(ToolTipMessage));
            }
        }

        /// <summary>Set once a status subscription to the server's scheduler was accepted.</summary>
        public bool Licensed
        {
            get { return _Licensed; }
            set
            {
                if (value == _Licensed) return;
                _Licensed = value;
                OnPropertyChanged(nameof(Licensed));
            }
        }

        /// <summary>A "connected" tip was shown since the last failure.</summary>
        public bool ReportedAsConnected
        {
            get { return _ReportedAsConnected; }
            set
            {
                if (value == _ReportedAsConnected) return;
                _ReportedAsConnected = value;
                OnPropertyChanged(nameof(ReportedAsConnected));
            }
        }

        /// <summary>A failure tip was shown since the last connect.</summary>
        public bool ReportedAsError
        {
            get { return _ReportedAsError; }
            set
            {
                if (value == _ReportedAsError) return;
                _ReportedAsError = value;
                OnPropertyChanged(nameof(ReportedAsError));
            }
        }

        /// <summary>The server has a scheduler and the status connection to it is live.</summary>
        public bool SchedulerRunning => ComService.StatusConnected && ComService.HasScheduler;

        /// <summary>The connection state changed: every status property is read again.</summary>
        public void ConnectionStatusChanged()
        {
            OnPropertyChanged(nameof(SchedulerRunning));
            OnPropertyChanged(nameof(Licensed));
            OnPropertyChanged(nameof(ToolTipMessage));
        }

        public int CompareTo(SchedulerServiceItem other)
        {
            if (other == null) return 1;
            int result = string.Compare(ComputerName, other.ComputerName, StringComparison.CurrentCultureIgnoreCase);
            return result != 0 ? result : string.CompareOrdinal(ComputerName, other.ComputerName);
        }

        int IComparable.CompareTo(object obj)
        {
            return CompareTo(obj as SchedulerServiceItem);
        }

        public override string ToString()
        {
            return ComputerName;
        }

        private void OnPropertyChanged(string name)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));
        }
    }
}
