// Stand-in for the maker's SPIStdEnumLib, which is not available: only the enums and members this
// project uses. Several names that the code uses for one role are aliases of one value, so callers
// written against different names meet; values agree with the literal numbers in the code.
using System;

namespace SPIStdEnumLib
{
    public static class MFTEnums
    {
        // AgentConfigs.Flags. Bits 1 and 2 are AgentConnectionFlags.Inbound/Outbound and bit 16 is
        // the code's LOCALONLY literal; SPIBase.Flag uses bits 65536 and 131072 of the same column.
        [Flags]
        public enum AgentConfig_Flags
        {
            RunService = 4,
            AllowExportLocally = RunService,
            ServiceStarted = RunService,
            IsLegacyOrDiskless = 8,
            ListenPort = 32,
            UseForConfiguration = 64,
            UseAsConfiguration = UseForConfiguration,
            IsScheduleService = 128,
            ReceiveDiskless = 256,
            AnnounceDiscovery = 512,
            OmitAsDefaultConnection = 1024,
            ConfigurationAccepted = 2048,
            FilterItem = 4096,
            TopologyIsCurrent = 8192,
            LocalAgent = 16384,
            AgentConfigFlag_DiscoverOtherServers = 32768,
        }

        // AgentConfigs.BindingType (and the Dest/Outbound binding types). 0 is unused.
        public enum BindingTypes
        {
            NamedPipes = 1,
            NamedPipe = NamedPipes,
            NetNamedPipeBinding = NamedPipes,
            NetTcp = 2,
            Tcp = NetTcp,
            NetTcpBinding = NetTcp,
            Net = NetTcp,
            DotNetTCP = NetTcp,
            Computer_Name = NetTcp,
            BindingType_BindingCom = NetTcp,
            NetMsmq = 3,
            NetMsmqBinding = NetMsmq,
            MSMQ = NetMsmq,
            WSDualHttp = 4,
            WSDualHttpBinding = WSDualHttp,
            WSHttp = 5,
            WSHttpBinding = WSHttp,
            BasicHttp = 6,
            BasicHttpBinding = BasicHttp,
            Udp = 7,
            UdpBinding = Udp,
            SOAP_UDP = Udp,
            TCPClient = 8,
            NetTcpStreaming = 9,
            NetTcpSecure = 10,
            NetTcpContextBinding = 11,
            NetTcpFederationBinding = 12,
            BasicHttpFederationBinding = 13,
            WSHttpFederationBinding = 14,
            WS2007HttpBinding = 15,
            WS2007FederationHttpBinding = 16,
            WSFederationHttpBinding = 17,
            HttpNoEncrypt = 18,
            HttpEncrypt = 19,
            HttpsNoEncrypt = 20,
            HttpsEncrypt = 21,
            WebHttp = 22,
            WSHttpS = 23,
            WSHttpsMetadata = 24,
            WSHttpMetadata = 25,
            WSHttpMetadataRid = 26,
            WSHttpSoap_MetadataNotifyRid = 27,
            WSDualHttp_MetadataNotifyRid = 28,
            NetTcpMetadata = 29,
            NetTcpMetadataRid = 30,
        }

        // AgentConfigs.EncryptionType. 0 means "not set, use the default".
        public enum EncryptionTypes
        {
            None = 0,
            NotSet = None,
            PlainText = None,
            Default = None,
            EncryptionType_None = None,
            NoEncryption = 1,
            DoNotSend = NoEncryption,
            Encrypt = 2,
            All = Encrypt,
            Encrypt_AES256 = 3,
            TLS = 4,
            EncryptOnlyMessageAndTransport = 5,
            Basic256_RSA = 6,
            Basic256_RSA15 = 7,
            Basic256_SHA256 = 8,
            Basic256_SHA256_RSA15 = 9,
            TripleDES_SHA = 10,
            TripleDES_RSA15 = 11,
            TripleDES_SHA256 = 12,
            TripleDES_SHA256_RSA15 = 13,
            Cert_Des_RsaSender2048_SignatureFirst = 14,
            Cert_Rij256_RsaSender2048_SignatureFirst = 15,
            Cert_Rij256_RsaSender2048_SecurePassword = 16,
            Cert_Rij256_RsaSender2048_HashedPassword = 17,
            Sign_Rij256_RsaSender2048_SignatureFirst = 18,
            Sign_Rij256_RsaSender2048_SecurePassword = 19,
            Sign_Rij256_RsaSender2048_HashedPassword = 20,
            Cert_Des_DssSender1024_SignatureLast = 21,
            Windows = 100,
            WindowsDefaults = Windows,
            EncryptOnlyTransport = Windows,
        }

        // ServiceConfigs.Flags. Bits the code sets as literals and that have no name here:
        // 128 imported, 512 from another database, 4194304 from a config import; 524288 is
        // ServiceFlagValues.SuppressWatchdogMonitoring and 268435456 the DataSet's UserConfigEnabled.
        [Flags]
        public enum Server_ServiceConfigsFlags
        {
            None = 0,
            ClientCreatesConnection = 1,
            ClientMachine = 2,
            ClientMobile = 4,
            DiscoverOtherServices = 8,
            IsScheduleService = 16,
            HasScheduler = IsScheduleService,
            SchedulerRunning = IsScheduleService,
            IncludeStandAloneJobs = 32,
            SetupCom = 64,
            SetupComFilters = 256,
            ServiceConfigsFlag_Local = 1024,
            TraceIO = 2048,
            TraceStatus = 4096,
            TraceJournal = 8192,
            TraceDriver = 16384,
            TraceClientJob = 32768,
            TraceTrayApp = 65536,
            TraceClientIO = 131072,
            TraceClientJournal = 262144,
            TraceClientWrap = 1048576,
            TraceWrap = 2097152,
            TraceWrapStatus = 8388608,
            TraceWrapJournal = 16777216,
            VersionUpdateDisabled = 33554432,
            VersionUpdateSuccess = 67108864,
            SCFG_FLAG_CLOUD = 134217728,
        }

        // The same ServiceConfigs.Flags column, as the merge code names it.
        [Flags]
        public enum ServiceConfig_Flags
        {
            LocalServer = 1024,
        }

        // AgentConnections.Flags; connections are created with 1 (configuration enabled).
        [Flags]
        public enum Server_AgentConnectionsFlags
        {
            UserDeleted = 2,
        }
    }

    // More names for bits of ServiceConfigs.Flags (see MFTEnums.Server_ServiceConfigsFlags).
    [Flags]
    public enum ServiceFlagValues
    {
        SuppressWatchdogMonitoring = 524288,
        SQLTraceAllInvariants = 536870912,
    }

    [Flags]
    public enum ServiceConfigFlags
    {
        None = 0,
        NoPerformanceAnalysis = 1073741824,
    }

    // Direction bits of AgentConfigs.Flags.
    [Flags]
    public enum AgentConnectionFlags
    {
        Inbound = 1,
        Outbound = 2,
    }

    public enum eEncryptionTypes
    {
        None = 0,
    }

    // A value of the AgentConfigs.BindingType column outside every MFTEnums.BindingTypes value.
    public enum NetworkConnectionTypes
    {
        TCPMessage = 1002,
    }

    // Bits of the log's DetailLevel; 128 turns on the configuration dumps.
    [Flags]
    public enum eMultipleMsgLogDetailLevels
    {
        Detailed = 128,
    }

    // Message ids for SPIBaseSource.SPI_Msg (texts in Messages.txt).
    public enum SPIMsgCodeEnums
    {
        PortDescriptionLine1 = 7101,
        PortDescriptionLine2 = 7102,
        PortDescriptionLine3 = 7103,
    }

    public enum eSPI_Msg
    {
        MsgSPI_AddinCantHaveConfigDB = 7201,
        MsgSPIDB_BadXMLConfig = 7202,
        MsgSPIDB_RecreateXMLConfig = 7203,
        MsgSPIDB_ConfigLostWarning = 7204,
    }
}
