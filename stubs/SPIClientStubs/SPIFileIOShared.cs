// Stand-in for the maker's SPIFileIOShared library, which is not available: the status contracts
// that a scheduler sends to its clients (StatusPackage with its LockStatus entries) and the
// subscription a client sends (SubscribeRequest). Only the members the tray client uses.
using System;
using System.Runtime.Serialization;
using System.Text;

namespace SPIFileIOShared
{
    /// <summary>
    /// One status message from a scheduler. A LockStatus with LockId Guid.Empty is the reset marker:
    /// the entries after it are everything the scheduler holds locked now. A LockStatus with an
    /// empty FileName reports that its lock was released.
    /// </summary>
    [DataContract]
    public class StatusPackage
    {
        /// <summary>What a package carries.</summary>
        [Flags]
        public enum StatusChangeFlags
        {
            None = 0,
            LockStatuses = 1,
            Messages = 2,
        }

        [DataMember]
        public StatusChangeFlags StatusChange { get; set; }

        [DataMember]
        public LockStatus[] LockStatuses { get; set; }

        /// <summary>A notification from the scheduler's administrator, or empty.</summary>
        [DataMember]
        public string Messages { get; set; }

        /// <summary>A readable dump for the trace: the change flags, the message and every lock entry.</summary>
        public override string ToString()
        {
            var sb = new StringBuilder();
            sb.Append("StatusPackage StatusChange=").Append(StatusChange);
            if (!string.IsNullOrEmpty(Messages))
            {
                sb.Append(", Messages=").Append(Messages);
            }
            LockStatus[] locks = LockStatuses;
            sb.Append(", LockStatuses=").Append(locks == null ? "none" : locks.Length.ToString());
            if (locks != null)
            {
                foreach (LockStatus item in locks)
                {
                    sb.AppendLine().Append("  ").Append(item == null ? "(null)" : item.ToString());
                }
            }
            return sb.ToString();
        }
    }

    /// <summary>One lock held on a scheduler's computer.</summary>
    [DataContract]
    public class LockStatus
    {
        [DataMember]
        public Guid LockId { get; set; }

        [DataMember]
        public string ComputerName { get; set; }

        [DataMember]
        public string Folder { get; set; }

        [DataMember]
        public string FileName { get; set; }

        [DataMember]
        public DateTime LockStartTime { get; set; }

        [DataMember]
        public string LockOwner { get; set; }

        /// <summary>The users the lock keeps out, a comma list of DOMAIN\USER ids.</summary>
        [DataMember]
        public string BlockedUsers { get; set; }

        public override string ToString()
        {
            if (LockId == Guid.Empty)
            {
                return "LockStatus reset marker";
            }
            return string.Format("LockStatus LockId={0}, ComputerName={1}, Folder={2}, FileName={3}, LockStartTime={4:u}, LockOwner={5}, BlockedUsers={6}",
                LockId, ComputerName, Folder, FileName, LockStartTime, LockOwner, BlockedUsers);
        }
    }

    /// <summary>A client's subscription to a scheduler's status.</summary>
    [DataContract]
    public class SubscribeRequest
    {
        /// <summary>What the client wants to be sent.</summary>
        [Flags]
        public enum StatusDetailFlags
        {
            None = 0,
            LockStatuses = 1,
            NotifyMessages = 2,
        }

        /// <summary>The database to report on; Guid.Empty for all.</summary>
        [DataMember]
        public Guid DBGuid { get; set; }

        [DataMember]
        public StatusDetailFlags DetailsNeeded { get; set; }

        /// <summary>The job to report on; Guid.Empty for all.</summary>
        [DataMember]
        public Guid JobId { get; set; }

        /// <summary>Filled in by the scheduler with the groups it found for the requestor.</summary>
        [DataMember]
        public string RequestorGroups { get; set; }

        /// <summary>The identities the client speaks for, a comma list of DOMAIN\USER ids.</summary>
        [DataMember]
        public string RequestorUserId { get; set; }

        public override string ToString()
        {
            return string.Format("SubscribeRequest DBGuid={0}, DetailsNeeded={1}, JobId={2}, RequestorUserId={3}",
                DBGuid, DetailsNeeded, JobId, RequestorUserId);
        }
    }
}
