using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using SPIComServiceSetLib;

namespace SyncLockStatus
{
    /// <summary>
    /// A lock in the client's lock list (Globals.g_LockList), as a scheduler reported it. Whether
    /// it blocks the user (MyAccessBlocked) follows from BlockedUsers and the identities the client
    /// speaks for; the server shown is the scheduler that reported it.
    /// </summary>
    public class LockStatusRec : INotifyPropertyChanged
    {
        private readonly string _ComputerName;
        private string _Owner;
        private string _BlockedUsers;

        public LockStatusRec(string ComputerName, string Folder, string FileName, DateTime LockStartTime, Guid ComServiceId, Guid LockId)
        {
            _ComputerName = ComputerName ?? "";
            this.Folder = Folder ?? "";
            this.FileName = FileName ?? "";
            this.LockStartTime = LockStartTime;
            this.ComServiceId = ComServiceId;
            this.LockId = LockId;
        }

        public event PropertyChangedEventHandler PropertyChanged;

        public Guid LockId { get; }

        /// <summary>The ComServiceId of the scheduler that reported the lock.</summary>
        public Guid ComServiceId { get; }

        public string Folder { get; }

        public string FileName { get; }

        public DateTime LockStartTime { get; }

        public string Owner
        {
            get { return _Owner; }
            set
            {
                if (value == _Owner) return;
                _Owner = value;
                OnPropertyChanged(nameof(Owner));
            }
        }

        /// <summary>The users the lock keeps out, a comma list of DOMAIN\USER ids.</summary>
        public string BlockedUsers
        {
            get { return _BlockedUsers; }
            set
            {
                if (value == _BlockedUsers) return;
                _BlockedUsers = value;
                OnPropertyChanged(nameof(BlockedUsers));
                OnPropertyChanged(nameof(MyAccessBlocked));
            }
        }

        /// <summary>
        /// True when one of BlockedUsers is one of the identities the client speaks for (the user
        /// and the users of the network connections, Globals.m_ConnectionsUsers). Ids compare in
        /// upper case with the domain's last dotted suffix removed, as UpdateConnectionUsers
        /// stores them: "dom.corp\user1" matches "DOM\USER1".
        /// </summary>
        public bool MyAccessBlocked
        {
            get
            {
                if (string.IsNullOrWhiteSpace(_BlockedUsers)) return false;
                HashSet<string> Mine = new HashSet<string>(SplitIds(Globals.m_ConnectionsUsers));
                if (Mine.Count == 0)
                {
                    Mine.Add(Globals.UserIdUppercase);
                }
                return SplitIds(_BlockedUsers).Any(Mine.Contains);
            }
        }

        /// <summary>The display name of the scheduler that reported the lock, else the lock's computer name.</summary>
        public string ServerName
        {
            get
            {
                ComServiceSet ServiceSet = Globals.ServiceSet;
                ComServiceItem Item = ServiceSet != null ? ServiceSet[ComServiceId] : null;
                return Item != null ? Item.DisplayName() : _ComputerName;
            }
        }

        private static IEnumerable<string> SplitIds(string Ids)
        {
            return (Ids ?? "").Split(',').Select(NormaliseId).Where(Id => Id.Length > 0);
        }

        // Upper case, and DOMAIN.SUFFIX\USER becomes DOMAIN\USER (as UpdateConnectionUsers does).
        private static string NormaliseId(string Id)
        {
            string Upper = (Id ?? "").Trim().ToUpperInvariant();
            string[] Parts = Upper.Split('\\');
            if (Parts.Length == 2)
            {
                int DotIdx = Parts[0].LastIndexOf('.');
                if (DotIdx != -1)
                {
                    Upper = Parts[0].Substring(0, DotIdx) + "\\" + Parts[1];
                }
            }
            return Upper;
        }

        public override string ToString()
        {
            return string.Format("{0} {1} ({2})", Folder, FileName, Owner);
        }

        private void OnPropertyChanged(string name)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));
        }
    }
}
