namespace SyncLockStatus
{
    /// <summary>
    /// Message ids of the client's own texts, read with SPIBaseSource.SPI_Msg((int)...); the texts
    /// are in the message table (stubs/SPIStubs/Messages.txt, ids 7301 to 7332).
    /// </summary>
    public enum LockStatusMsgs
    {
        SPIMsgLockStatusLockStatus = 7301,
        SPIMsgLockStatusLocks = 7302,
        SPIMsgLockStatusLocksTT = 7303,
        SPIMsgLockStatusCommunications = 7304,
        SPIMsgLockStatusOptions = 7305,
        SPIMsgLockStatusOptionsTT = 7306,
        SPIMsgLockStatusFolder = 7307,
        SPIMsgLockStatusFile = 7308,
        SPIMsgLockStatusLockOwner = 7309,
        SPIMsgLockStatusBlockedUsers = 7310,
        SPIMsgLockStatusCreateTime = 7311,
        SPIMsgLockStatus_AutoDiscoverDesc = 7312,
        SPIMsgLockStatus_AutoDiscoverDesc_0 = 7313,
        SPIMsgLockStatus_AutoDiscoverDesc_1 = 7314,
        SPIMsgLockStatusAutoDiscover = 7315,
        SPIMsgLockStatusAutoDiscoverRestart = 7316,
        SPIMsgLockStatusConfigureConnections = 7317,
        SPIMsgLockStatusHelp = 7318,
        SPIMsgLockStatusComputerName = 7319,
        SPIMsgLockStatusStatus = 7320,
        SPIMsgLockStatusPopupDuration = 7321,
        SPIMsgLockStatusPopupDurationTT = 7322,
        SPIMsgLockStatusProgram = 7323,
        SPIMsgLockStatusTraceFolderUsed = 7324,
        SPIMsgLockStatusTraceFolderIsEmpty = 7325,
        SPIMsgLockStatusShutdown = 7326,
        SPIMsgLockStatusShutdownTT = 7327,
        SPIMsgLockStatusMenuServers = 7328,
        SPIMsgLockStatusMenuServersTT = 7329,
        SPIMsgLockStatus_CheckVersion = 7330,
        SPIMsgLockStatus_CheckVersionFailure = 7331,
        SPIMsgLockStatus_UpdateNoNetwork = 7332,
    }
}
