' Builds and holds the connection settings for one named computer from the DBAgentConfig dataset
' shared through SPIComConfig. The constructor finds or adds the computer's ServiceConfigs row and
' copies its flags, limits, timeout and certificate settings into fields. For an FSC or FSN
' program on the local machine it then builds listen ports. In every other case it builds outbound
' DestinationConfigs from AgentConfigs and AgentConnections, adding default rows when none fit.
' SortOutboundConnections orders those entries, LoadCurrentConnectionConfig picks the current one,
' and the CurConn properties read it with fallbacks. BuildConnectionDataSet exports a trimmed and
' signed XML copy of the dataset.
Imports System.Reflection
Imports System.Security.Cryptography.X509Certificates
Imports System.ServiceModel
Imports SPIDBLib
Imports SPILicenseLib
Imports SPIStdBaseLib
Imports SPIStdBaseWLib
Imports SPIStdEnumLib
Imports SPIStdEnumLib.MFTEnums
Imports System.Text


''' <summary>
''' Holds one computer's service settings, read from the shared DBAgentConfig dataset in
''' clsSPIComConfig. Constructing it can add ServiceConfigs, AgentConfigs and AgentConnections
''' rows to that dataset.
''' </summary>
Public Class ComputerConfig

    ''' <summary>
    ''' Prefix for trace entry names. The constructor replaces it with a form that includes the
    ''' computer name, so every later SPIEnter call made by this instance is tagged with that name.
    ''' </summary>
    Private ModuleName As String = "ComputerConfig"
    ''' <summary>
    ''' Owner of the shared dataset s_DBConfig and of defaults such as DefaultTCPPort and
    ''' AllowDefaultLocalConnections. Every row this class reads or adds lives in that shared
    ''' dataset, so other ComputerConfig instances see the rows added here.
    ''' </summary>
    Private _clsSPIComConfig As SPIComConfig
    Friend ReadOnly Property clsSPIComConfig() As SPIComConfig
        Get
            Return _clsSPIComConfig
        End Get
    End Property

    ''' <summary>
    ''' Set only in the constructor, when the computer's ServiceConfigs row already existed before
    ''' this call and names a machine other than the local one.
    ''' </summary>
    Private _ConfiguredMachine As Boolean
    Public ReadOnly Property ConfiguredMachine() As Boolean
        Get
            ' True when the row was preconfigured for a remote machine, or when the flags mark a
            ' client machine or client mobile. Each flag test masks with And, and CBool turns any
            ' nonzero result into True.
            Return _ConfiguredMachine OrElse
                CBool(ServiceConfigsFlags And Server_ServiceConfigsFlags.ClientMachine) OrElse
                CBool(ServiceConfigsFlags And Server_ServiceConfigsFlags.ClientMobile)
        End Get
    End Property

    ''' <summary>
    ''' Bit flags copied from the ServiceConfigs row. The Has, Trace and connection properties below
    ''' each read one bit of this value, so assigning a new value through the setter changes all of
    ''' them at once.
    ''' </summary>
    Private _ServiceConfigsFlags As Server_ServiceConfigsFlags
    Public Property ServiceConfigsFlags() As Server_ServiceConfigsFlags
        Get
            Return _ServiceConfigsFlags
        End Get
        Set(value As Server_ServiceConfigsFlags)
            _ServiceConfigsFlags = value
        End Set
    End Property

    Private _ServiceConfigId As Guid
    Public ReadOnly Property ServiceConfigId() As Guid
        Get
            Return _ServiceConfigId
        End Get
    End Property

    Private _ComputerName As String
    Public ReadOnly Property ComputerName() As String
        Get
            Return _ComputerName
        End Get
    End Property

    Private _ComputerNameUpper As String
    Public ReadOnly Property ComputerNameUpper() As String
        Get
            Return _ComputerNameUpper
        End Get
    End Property

    ''' <summary>
    ''' Stays Nothing unless InitializeListenPorts runs, which happens only for the local machine in
    ''' an FSC or FSN program. ToString, CreateDefaultAgentConfigs and LoadCurrentConnectionConfig
    ''' all test it for Nothing before use.
    ''' </summary>
    Private _ListenPorts As System.Collections.ObjectModel.ObservableCollection(Of OutboundConnection)
    Public ReadOnly Property ListenPorts() As System.Collections.ObjectModel.ObservableCollection(Of OutboundConnection)
        Get
            Return _ListenPorts
        End Get
    End Property

    ''' <summary>
    ''' Outbound connections from the local machine to this computer, filled by
    ''' BuildDestinationConfigs and BuildDestinationConfigsFromAgentConnections. It is created
    ''' empty, so it is never Nothing, and rebuilds add to it without clearing it.
    ''' </summary>
    Private _DestinationConfigs As New System.Collections.ObjectModel.ObservableCollection(Of OutboundConnection)
    Public ReadOnly Property DestinationConfigs() As System.Collections.ObjectModel.ObservableCollection(Of OutboundConnection)
        Get
            Return _DestinationConfigs
        End Get
    End Property

    ''' <summary>
    ''' Preferred connection for exchanging configuration with this computer, chosen in
    ''' BuildDestinationConfigsFromAgentConnections. SortOutboundConnections appends it to
    ''' AvailableConnectionConfigs when it is not already among the destinations.
    ''' </summary>
    Private _DestExchangeConfig As OutboundConnection
    Public ReadOnly Property DestExchangeConfig() As OutboundConnection
        Get
            Return _DestExchangeConfig
        End Get
    End Property

    Public ReadOnly Property HasScheduler() As Boolean
        Get
            ' Masks the flags with one bit, and Return converts the enum result to Boolean, so any
            ' nonzero value gives True and zero gives False. The other flag properties below
            ' follow the same pattern.
            Return (ServiceConfigsFlags And Server_ServiceConfigsFlags.HasScheduler)
        End Get
    End Property
    Public ReadOnly Property ClientCreatesConnection() As Boolean
        Get
            Return (ServiceConfigsFlags And Server_ServiceConfigsFlags.ClientCreatesConnection)
        End Get
    End Property
    Public ReadOnly Property IncludeStandAloneJobs() As Boolean
        Get
            Return (ServiceConfigsFlags And Server_ServiceConfigsFlags.IncludeStandAloneJobs)
        End Get
    End Property

    ''' <summary>
    ''' Limit in bytes per millisecond, copied from the ServiceConfigs row. SystemLimitMbps holds
    ''' the same limit converted in the constructor. A new row stores 0 here.
    ''' </summary>
    Private _SystemLimitBytesPerMS As Double
    Public ReadOnly Property SystemLimitBytesPerMS() As Double
        Get
            Return _SystemLimitBytesPerMS
        End Get
    End Property

    ''' <summary>
    ''' Fraction of the network, where a new row gets 1.0. SystemLimitPercent holds the same value
    ''' multiplied by 100.
    ''' </summary>
    Private _SystemLimitPercentOfNet As Double
    Public ReadOnly Property SystemLimitPercentOfNet() As Double
        Get
            Return _SystemLimitPercentOfNet
        End Get
    End Property

    Private _SystemLimitMbps As Double
    Public ReadOnly Property SystemLimitMbps() As Double
        Get
            Return _SystemLimitMbps
        End Get
    End Property

    ''' <summary>
    ''' Per-destination limit in bytes per millisecond. CurConnLimitBytesPerMS treats 0 as unset and
    ''' otherwise takes the smaller of this value and the current connection's limit.
    ''' </summary>
    Private _DestLimitBytesPerMS As Double
    Public ReadOnly Property DestLimitBytesPerMS() As Double
        Get
            Return _DestLimitBytesPerMS
        End Get
    End Property

    ''' <summary>
    ''' Computed once in the constructor as DestLimitBytesPerMS * 8 / 1000. For example, 125 bytes
    ''' per ms gives 1.0 Mbps.
    ''' </summary>
    Private _DestLimitMbps As Double
    Public ReadOnly Property DestLimitMbps() As Double
        Get
            Return _DestLimitMbps
        End Get
    End Property


    Private _SystemLimitPercent As Double
    Public ReadOnly Property SystemLimitPercent() As Double
        Get
            Return _SystemLimitPercent
        End Get
    End Property


    ''' <summary>
    ''' Copied as is from the row. A new row stores 0. The description text for this setting comes
    ''' from MaxFileCopiesDescription.
    ''' </summary>
    Private _MaxFileCopies As Short
    Public ReadOnly Property MaxFileCopies() As Short
        Get
            Return _MaxFileCopies
        End Get
    End Property

    ''' <summary>
    ''' Certificate search criteria copied from the row. A new row is given FindByTimeNotYetValid
    ''' with an empty match value.
    ''' </summary>
    Private _CertFindType As X509FindType
    Public ReadOnly Property CertFindType As X509FindType
        Get
            Return _CertFindType
        End Get
    End Property

    Private _CertMatchValue As String
    Public ReadOnly Property CertMatchValue() As String
        Get
            Return _CertMatchValue
        End Get
    End Property

    ''' <summary>
    ''' Timeout from the row. CurConnTimeoutSeconds falls back to this value when the current
    ''' connection has a timeout of 0.
    ''' </summary>
    Private _TimeoutSeconds As Short
    Public ReadOnly Property TimeoutSeconds() As Short
        Get
            Return _TimeoutSeconds
        End Get
    End Property


    Public ReadOnly Property MaxFileCopiesDescription() As String
        Get
            ' Joins two message texts from SPI_Msg into one description string. Nothing here
            ' depends on the computer's own values.
            Return SPI_Msg(6643) _
                & SPI_Msg(6644)
        End Get
    End Property
    Private _MaxDiskBusy As Short
    Public Property MaxDiskBusy() As Short
        Get
            Return _MaxDiskBusy
        End Get
        Set(value As Short)
            ' Stores the value and logs it only when it changes, so setting the same value twice
            ' writes a single log line.
            If value <> _MaxDiskBusy Then
                _MaxDiskBusy = value
                If cSPI.cSPILog.LogIsActive Then
                    cSPI.cSPILog.InsertMsg(String.Format("{0} MaxdiskBusy={1:n0}", Me.ComputerName, _MaxDiskBusy), True, True)
                End If
            End If
        End Set
    End Property
    Public ReadOnly Property MaxDiskBusyDescription() As String
        Get
            ' The default shown comes from clsSPIComConfig, not from this computer's value.
            Return SPI_Msg(6645) _
                & SPI_Msg(6646) _
                & SPI_Msg(6647) _
                & String.Format(SPI_Msg(6943), clsSPIComConfig.DefaultMaxDiskBusy)
        End Get
    End Property

    ''' <summary>
    ''' Filled in the constructor by splitting the row's comma-separated SendIPAddress. Entries are
    ''' not trimmed, so "a, b" gives "a" and " b". An empty value leaves the list empty.
    ''' </summary>
    Private _SendIPAddresses As New List(Of String)
    Public ReadOnly Property SendIPAddresses() As List(Of String)
        Get
            Return _SendIPAddresses
        End Get
    End Property

    ''' <summary>Returns an array of base addresses for WCF services.</summary>
    ''' <param name="ServiceName">String Service name, such as FSC, FSN, or FSR</param>
    Public Function BaseAddresses(ServiceName As String, Optional AddLocalHost As Boolean = False) As System.Uri()
        Dim Uris As New Dictionary(Of String, Uri)(256, StringComparer.OrdinalIgnoreCase)
        ' Add localhost service Uris to each machine in case we want to connect to a computer by name.
        If AddLocalHost Then
            Dim key As String = String.Format("http://localhost:8000/{0}/", ServiceName).ToUpperInvariant
            If Not Uris.ContainsKey(key) Then
                Uris.Add(key, New Uri(String.Format("http://localhost:8000/{0}/", ServiceName)))
            End If
        End If
        Return Uris.Values.ToArray

    End Function
    ''' <summary>
    ''' Auto-property set from the row's TracePath in the constructor and printed by ToString.
    ''' Unlike most settings in this class it is writable from outside.
    ''' </summary>
    Public Property TracePath() As String



    ''' <summary>
    ''' Each Trace property reads one bit of ServiceConfigsFlags, so they all reflect the value last
    ''' assigned through that property's setter.
    ''' </summary>
    Public ReadOnly Property TraceClientWrap() As Boolean
        Get
            Return (ServiceConfigsFlags And Server_ServiceConfigsFlags.TraceClientWrap)
        End Get
    End Property
    Public ReadOnly Property TraceWrap() As Boolean
        Get
            Return (ServiceConfigsFlags And Server_ServiceConfigsFlags.TraceWrap)
        End Get
    End Property
    Public ReadOnly Property TraceIO() As Boolean
        Get
            Return (ServiceConfigsFlags And Server_ServiceConfigsFlags.TraceIO)
        End Get
    End Property
    Public ReadOnly Property TraceStatus() As Boolean
        Get
            Return (ServiceConfigsFlags And Server_ServiceConfigsFlags.TraceStatus)
        End Get
    End Property
    Public ReadOnly Property TraceJournal() As Boolean
        Get
            Return (ServiceConfigsFlags And Server_ServiceConfigsFlags.TraceJournal)
        End Get
    End Property
    Public ReadOnly Property TraceDriver() As Boolean
        Get
            Return (ServiceConfigsFlags And Server_ServiceConfigsFlags.TraceDriver)
        End Get
    End Property

    Public ReadOnly Property TraceClientJob() As Boolean
        Get
            Return (ServiceConfigsFlags And Server_ServiceConfigsFlags.TraceClientJob)
        End Get
    End Property
    Public ReadOnly Property TraceTrayApp() As Boolean
        Get
            Return (ServiceConfigsFlags And Server_ServiceConfigsFlags.TraceTrayApp)
        End Get
    End Property
    Public ReadOnly Property TraceClientIO() As Boolean
        Get
            Return (ServiceConfigsFlags And Server_ServiceConfigsFlags.TraceClientIO)
        End Get
    End Property
    Public ReadOnly Property TraceClientJournal() As Boolean
        Get
            Return (ServiceConfigsFlags And Server_ServiceConfigsFlags.TraceClientJournal)
        End Get
    End Property
    Public ReadOnly Property DiscoverOtherServices() As Boolean
        Get
            Return (ServiceConfigsFlags And Server_ServiceConfigsFlags.DiscoverOtherServices)
        End Get
    End Property


    ''' <summary>
    ''' ComputerName must not be Nothing, because it is upper-cased at once. Order matters here.
    ''' ComputerNameUpper, ServiceConfigId and the flags are set before BuildDestinationConfigs
    ''' runs, because that method and the ones it calls compare ComputerNameUpper with the local
    ''' machine and stamp new rows with ServiceConfigId.
    ''' </summary>
    Friend Sub New(ByVal clsSPIComConfig As SPIComConfig,
                   ByVal ComputerName As String)
        Dim FirstCallId As Int32
        Try
            ' ModuleName is set before SPIEnter so that trace lines carry the computer name.
            ModuleName = String.Format("ComputerConfig[{0}]", ComputerName)
            ' Must be paired with SPIExit using the same FirstCallId. The Finally block does this
            ' on success and on failure.
            FirstCallId = cSPI.SPIEnter(ModuleName & ".New", SPIBase.EnterExitTraceLevels.Low)

            _clsSPIComConfig = clsSPIComConfig
            _ComputerName = ComputerName
            _ComputerNameUpper = _ComputerName.ToUpperInvariant
            ' Finds the computer's row by comparing upper-cased names, so server1 and SERVER1
            ' match the same row. If several rows match, the first one in table order is used.
            Dim NewServiceConfigRow As DBAgentConfig.ServiceConfigsRow = _
                (From s As DBAgentConfig.ServiceConfigsRow In clsSPIComConfig.s_DBConfig.ServiceConfigs _
                 Where s.ComputerName.ToUpperInvariant = Me.ComputerNameUpper _
                 Select s).FirstOrDefault
            If NewServiceConfigRow Is Nothing Then
                ' Add a new service configs row for this new computer.
                NewServiceConfigRow = clsSPIComConfig.s_DBConfig.ServiceConfigs.NewServiceConfigsRow
                ' A new row gets zero limits and timeout, a full network share of 1.0, no flags,
                ' the shared database GUID and a fresh ServiceConfigId. It is added with RowState
                ' Added and is not accepted, unlike the agent rows added elsewhere in this class.
                With NewServiceConfigRow
                    .AgentOptions = 0
                    .AlterDate = DateTime.UtcNow
                    .AlterUser = "System"
                    .CertFindType = X509FindType.FindByTimeNotYetValid
                    .CertMatchValue = ""
                    .ComputerName = ComputerName
                    .DBGUID = clsSPIComConfig.s_DBGuid
                    .DestLimitBytesPerMS = 0
                    .Flags = 0
                    .MaxDiskBusy = 0
                    .MaxFileCopies = 0
                    .SendIPAddress = ""
                    .ServerId = 0
                    .ServiceConfigId = Guid.NewGuid
                    .SID = ""
                    .SystemLimitBytesPerMS = 0
                    .SystemLimitPercentOfNet = 1.0
                    .TimeoutSeconds = 0
                    .TracePath = ""
                    .VersionMajor = 0
                    .VersionMinor = 0
                End With
                clsSPIComConfig.s_DBConfig.ServiceConfigs.AddServiceConfigsRow(NewServiceConfigRow)

                If cSPI.cSPILog.LogIsActive Then
                    cSPI.cSPILog.InsertMsg(String.Format("Adding new ServiceConfigsRow for {0}", NewServiceConfigRow.ComputerName), True, True)
                End If
            End If
            ' A row that was already in the dataset and is not the local machine marks the
            ' computer as configured. A row just added here keeps RowState Added, so it never sets
            ' the flag.
            If NewServiceConfigRow.RowState <> DataRowState.Added AndAlso
                NewServiceConfigRow.ComputerName.ToUpperInvariant <> MachineName.LocalMachine.ComputerNameUpper Then
                _ConfiguredMachine = True
            End If
            ' Assigned through the property setter. From here on, every flag property reads these
            ' bits.
            Me.ServiceConfigsFlags = NewServiceConfigRow.Flags
            _ServiceConfigId = NewServiceConfigRow.ServiceConfigId
            _SystemLimitPercentOfNet = NewServiceConfigRow.SystemLimitPercentOfNet
            _DestLimitBytesPerMS = NewServiceConfigRow.DestLimitBytesPerMS
            _SystemLimitBytesPerMS = NewServiceConfigRow.SystemLimitBytesPerMS
            ' Converts bytes per millisecond to megabits per second. Multiplying by 8 gives
            ' kilobits per second, and dividing by 1000 gives Mbps. For example, 1250 bytes per ms
            ' gives 10.0 Mbps.
            _DestLimitMbps = NewServiceConfigRow.DestLimitBytesPerMS * 8 / 1000
            _SystemLimitMbps = NewServiceConfigRow.SystemLimitBytesPerMS * 8 / 1000
            ' The stored fraction becomes a percentage, so 0.5 becomes 50 and the new-row default
            ' of 1.0 becomes 100.
            _SystemLimitPercent = NewServiceConfigRow.SystemLimitPercentOfNet * 100
            _MaxFileCopies = NewServiceConfigRow.MaxFileCopies
            _MaxDiskBusy = NewServiceConfigRow.MaxDiskBusy
            _CertFindType = NewServiceConfigRow.CertFindType
            _CertMatchValue = NewServiceConfigRow.CertMatchValue
            ' Len returns 0 for Nothing as well as for an empty string, so neither case adds
            ' entries to SendIPAddresses.
            If Len(NewServiceConfigRow.SendIPAddress) > 0 Then
                SendIPAddresses.AddRange(NewServiceConfigRow.SendIPAddress.Split(","c))
            End If
            _TimeoutSeconds = NewServiceConfigRow.TimeoutSeconds
            TracePath = NewServiceConfigRow.TracePath

            ' Description of the source database whose DBGUID matches the row, or Nothing if no
            ' SourceDatabases row matches.
            _SourceDBName = (From d In clsSPIComConfig.s_DBConfig.SourceDatabases _
                             Where d.DBGUID = NewServiceConfigRow.DBGUID _
                             Select d.Description).FirstOrDefault
            _DBGUID = NewServiceConfigRow.DBGUID

            Dim LocalListenPortsLoaded As Boolean = False
            ' There are two paths. An FSC or FSN program running on the local machine builds
            ' listen ports for itself and clears AvailableConnectionConfigs. Every other case
            ' builds outbound destinations, apart from the client-creates-connection case tested
            ' below, where nothing is built.
            If cSPI.SPIProgramId = SPIBase.SPIProgramIds.FSC _
                    OrElse cSPI.SPIProgramId = SPIBase.SPIProgramIds.FSN Then
                If ComputerNameUpper = MachineName.LocalMachine.ComputerNameUpper Then
                    ' Now load outbound connection details for the current machine.
                    InitializeListenPorts(NewServiceConfigRow)
                    AvailableConnectionConfigs.Clear()
                    LocalListenPortsLoaded = True
                End If
            End If
            If Not LocalListenPortsLoaded Then
                ' In an FSC program of the FSC product category, a computer whose row has
                ' ClientCreatesConnection and no listen ports gets neither destinations nor a
                ' sorted list. DestinationConfigs then stays empty and LoadCurrentConnectionConfig
                ' finds nothing to select, so CurrentConnectionConfig stays Nothing.
                If cSPI.ProductCategory = SPIBase.ProductCategories.FSC _
                        AndAlso cSPI.SPIProgramId = SPIBase.SPIProgramIds.FSC _
                        AndAlso (NewServiceConfigRow.Flags And Server_ServiceConfigsFlags.ClientCreatesConnection) <> 0 _
                        AndAlso ListenPorts Is Nothing Then
                    If cSPI.cSPILog.LogIsActive Then
                        cSPI.cSPILog.InsertMsg("No outbound connection will be created for a machine configured with ClientCreatesConnection. ", True, True)
                    End If
                Else

                    ' Must run before SortOutboundConnections, which copies DestinationConfigs and
                    ' DestExchangeConfig into AvailableConnectionConfigs.
                    BuildDestinationConfigs() ' After ComputerNameUpper has been set above
                    SortOutboundConnections()
                End If
            End If
            ' Runs on every path, so the current connection reflects whichever of ListenPorts or
            ' AvailableConnectionConfigs was filled above.
            LoadCurrentConnectionConfig()

            If cSPI.cSPILog.LogIsActive Then
                cSPI.cSPILog.InsertMsg("New: " & Me.ToString, True, True)
            End If
        Catch ex As Exception
            ' Errors are attached to the SPI error record and rethrown. A failed construction
            ' leaves any rows already added to the shared dataset in place.
            cSPI.SPI_ErrAttach(0, "", False, -1, False, 0, 0, ex, "")
            Throw
        Finally
            cSPI.SPIExit(FirstCallId)
        End Try

    End Sub

    Private _SourceDBName As String
    Public ReadOnly Property SourceDBName() As String
        Get
            Return _SourceDBName
        End Get
    End Property


    ''' <summary>Return a string containing the key property values from
    ''' this ComputerConfig</summary>
    ''' <returns>String</returns>
    Public Overrides Function ToString() As String
        ' Builds a multi-line summary for trace logs. Each list section is written only when its
        ' collection is not Nothing, and each entry uses the OutboundConnection's own ToString.
        Dim StrBuff As New Text.StringBuilder(1024)

        StrBuff.AppendFormat("ComputerConfig ComputerName={0}", ComputerName)
        StrBuff.AppendFormat(", ServiceConfigFlags={0}", ServiceConfigsFlags)
        StrBuff.Append(Environment.NewLine)
        StrBuff.AppendFormat("    ConfigPath={0}", clsSPIComConfig.ConfigPath)

        StrBuff.Append(Environment.NewLine)
        ' The n0 format writes thousands separators and no decimals. The percent sign is appended
        ' as literal text, not as a percent format.
        StrBuff.AppendFormat("    MaxDiskBusy={0:n0}%", MaxDiskBusy)
        StrBuff.AppendFormat(", MaxFileCopies={0:n0}", MaxFileCopies)
        StrBuff.AppendFormat(", TimeoutSeconds={0:n0}", TimeoutSeconds)

        StrBuff.Append(Environment.NewLine)
        StrBuff.AppendFormat("    ServiceConfigId={0}", ServiceConfigId)
        StrBuff.AppendFormat(", SystemLimitPercent={0:n0}", SystemLimitPercent)
        StrBuff.AppendFormat(", ConfiguredMachine={0}", ConfiguredMachine)

        StrBuff.Append(Environment.NewLine)
        ' The n1 format shows one decimal, so the computed Mbps values keep fractions such as 0.8
        ' for 100 bytes per ms.
        StrBuff.AppendFormat("  DestLimitMbps={0:n1}", DestLimitMbps)
        StrBuff.AppendFormat(", SystemLimitMbps={0:n1}", SystemLimitMbps)
        StrBuff.AppendFormat(", DestLimitBytesPerMS={0:n0}", DestLimitBytesPerMS)
        StrBuff.AppendFormat(", SystemLimitBytesPerMS={0:n0}", SystemLimitBytesPerMS)

        StrBuff.Append(Environment.NewLine)
        StrBuff.AppendFormat("    TracePath={0}", TracePath)

        If ListenPorts IsNot Nothing Then
            StrBuff.Append(Environment.NewLine)
            StrBuff.Append("ListenPorts:")
            For Each iPort As OutboundConnection In ListenPorts
                StrBuff.Append(Environment.NewLine)
                StrBuff.Append(iPort.ToString)
                StrBuff.Append(Environment.NewLine)
            Next
        End If

        If DestExchangeConfig IsNot Nothing Then
            StrBuff.Append(Environment.NewLine)
            StrBuff.Append("DestExchangeConfig: ")
            StrBuff.Append(Environment.NewLine)
            StrBuff.Append(DestExchangeConfig.ToString)
            StrBuff.Append(Environment.NewLine)
        End If

        If DestinationConfigs IsNot Nothing Then
            StrBuff.Append(Environment.NewLine)
            StrBuff.Append("DestinationConfigs:")
            For Each iDestinationConfig As OutboundConnection In DestinationConfigs
                StrBuff.Append(Environment.NewLine)
                StrBuff.Append(iDestinationConfig.ToString)
                StrBuff.Append(Environment.NewLine)
            Next
        End If

        Return StrBuff.ToString
    End Function


    ''' <summary>
    ''' Runs only for the local machine in an FSC or FSN program. The named-pipe connection is added
    ''' first, so it becomes ListenPorts(0), which LoadCurrentConnectionConfig selects as the
    ''' current connection. One more entry is then added for each distinct combination of binding,
    ''' port and encryption among this service config's network AgentConfigs.
    ''' </summary>
    Private Sub InitializeListenPorts(ByVal ServiceConfigsRow As DBAgentConfig.ServiceConfigsRow)
        Dim FirstCallId As Int32
        Try
            FirstCallId = cSPI.SPIEnter(ModuleName & ".InitializeListenPorts", SPIBase.EnterExitTraceLevels.Low)

            _ListenPorts = New System.Collections.ObjectModel.ObservableCollection(Of OutboundConnection)
            ' Assigned through the property, which logs the change if a value was present.
            Me.CurrentConnectionConfig = Nothing ' Assume we will not have any ports for now.

            ' Always setup config for Named Pipes, even if it is not configured.
            Dim cLocalConnection As OutboundConnection = AddNamedPipesConnection()
            If cLocalConnection IsNot Nothing Then
                ListenPorts.Add(cLocalConnection)
            End If

            ' Client machines never listen.
            If Me.ClientCreatesConnection Then
                ' Exit Sub inside the Try still runs the Finally block, so SPIExit stays paired.
                ' In this case ListenPorts holds only the named-pipe entry.
                Exit Sub
            End If

            Dim SourceDBRow As DBAgentConfig.SourceDatabasesRow = clsSPIComConfig.s_DBConfig.SourceDatabases.FindByDBGUID(ServiceConfigsRow.DBGUID)
            ' Ordering by binding, port and encryption places equal combinations next to each
            ' other. The duplicate check in the loop only compares each row with the previously
            ' added one, so it relies on this order.
            Dim AuthAgentConfigs As List(Of DBAgentConfig.AgentConfigsRow) = (From a In clsSPIComConfig.s_DBConfig.AgentConfigs _
                                                                              Where a.ServiceConfigId = ServiceConfigsRow.ServiceConfigId _
                                                                                 AndAlso a.BindingType <> BindingTypes.NamedPipes _
                                                                              Order By a.BindingType, a.PortNumber, a.EncryptionType _
                                                                              Select a).ToList
            ' If this service has no network AgentConfigs and local defaults are allowed, a
            ' default TCP AgentConfig is created and the query runs again. Because ListenPorts
            ' holds only the named-pipe entry at this point, CreateDefaultAgentConfigs also
            ' rebuilds DestinationConfigs.
            If AuthAgentConfigs.Count = 0 AndAlso clsSPIComConfig.AllowDefaultLocalConnections AndAlso Not ClientCreatesConnection Then

                CreateDefaultAgentConfigs(ComputerName, AgentConfig_Flags.AllowExportLocally, BindingTypes.Tcp, EncryptionTypes.Default, 0)
                ' The repeated query has no Order By, so for these rows the adjacency check below
                ' works on table order.
                AuthAgentConfigs = (From a In clsSPIComConfig.s_DBConfig.AgentConfigs _
                                                                              Where a.ServiceConfigId = ServiceConfigsRow.ServiceConfigId _
                                                                                 AndAlso a.BindingType <> BindingTypes.NamedPipes _
                                                                              Select a).ToList

            End If
            ' The tracked combination starts at zeros. A row adds a listen port only when its
            ' binding, resolved port or resolved encryption differs from the last added row.
            Dim CurrentBindingType As BindingTypes = 0
            Dim CurrentPortNumber As Integer
            Dim currentEncryptionType As Integer
            For Each AuthAgentConfigRow As DBAgentConfig.AgentConfigsRow In AuthAgentConfigs
                With AuthAgentConfigRow
                    If .BindingType <> BindingTypes.NamedPipes Then
                        Dim PortNumber As Integer = .PortNumber
                        ' A port of 0 resolves to DefaultTCPPort for every binding, and an
                        ' encryption of 0 resolves to DefaultEncryptionType. The comparison uses
                        ' these resolved values, so rows (Tcp, 0, 0) and (Tcp, DefaultTCPPort, 0)
                        ' in sequence produce a single listen port.
                        If PortNumber = 0 Then
                            PortNumber = clsSPIComConfig.DefaultTCPPort
                        End If
                        Dim EncryptionType As Integer = 0
                        EncryptionType = .EncryptionType
                        If EncryptionType = 0 Then
                            EncryptionType = CInt(ConnectionConfig.DefaultEncryptionType)
                        End If
                        If .BindingType <> CurrentBindingType OrElse PortNumber <> CurrentPortNumber OrElse EncryptionType <> currentEncryptionType Then
                            CurrentBindingType = .BindingType
                            CurrentPortNumber = PortNumber
                            currentEncryptionType = EncryptionType
                            ' Passes Nothing for the connection row, because a listen port is
                            ' built from the agent config alone.
                            Dim cPort As New OutboundConnection(Me, AuthAgentConfigRow, Nothing)
                            ListenPorts.Add(cPort)
                        End If
                    End If
                End With

            Next
        Catch ex As Exception
            cSPI.SPI_ErrAttach(0, "", False, -1, False, 0, 0, ex, "")
            Throw

        Finally
            cSPI.SPIExit(FirstCallId)
        End Try
    End Sub

    ''' <summary>Build the DestinationConfigs of OutBoundConnections used to connect
    ''' to other computers from the current computer.</summary>
    Private Sub BuildDestinationConfigs(Optional ByVal CreateDefault As Boolean = True)
        Dim FirstCallId As Int32
        ' Set only when the body throws. It keeps the Finally block from creating default rows
        ' after a failure.
        Dim AssertedCaught As Boolean = False
        Try
            FirstCallId = cSPI.SPIEnter(ModuleName & ".BuildDestinationConfigs" &
                                        " CreateDefault=" & CreateDefault,
                                        SPIBase.EnterExitTraceLevels.Low)

            ' For the local machine, defaults are suppressed when local default connections are
            ' disallowed or when this computer creates its own connection as a client.
            If ComputerNameUpper = MachineName.LocalMachine.ComputerNameUpper Then
                ' Do not create default connectionconfigs for local machine
                If Not clsSPIComConfig.AllowDefaultLocalConnections OrElse ClientCreatesConnection Then
                    CreateDefault = False
                End If
            End If

            ' Clears the current choice through the property, which logs the change. In the
            ' constructor path, LoadCurrentConnectionConfig sets it again afterwards.
            CurrentConnectionConfig = Nothing

            ' A non-service program on the local machine reaches its own service through named
            ' pipes. The entry is added only when DestinationConfigs has no NamedPipes entry yet,
            ' so repeated rebuilds do not duplicate it.
            If ComputerNameUpper = MachineName.LocalMachine.ComputerNameUpper AndAlso
                cSPI.SPIProgramId <> SPIBase.SPIProgramIds.FSC AndAlso cSPI.SPIProgramId <> SPIBase.SPIProgramIds.FSN Then
                ' Add Named Pipes for this client.
                If Not (From d In DestinationConfigs
                        Where d.BindingType = BindingTypes.NamedPipes).Select(Function(d) True).FirstOrDefault Then
                    Dim cLocalConnection As OutboundConnection = AddNamedPipesConnection()
                    DestinationConfigs.Add(cLocalConnection)
                End If
            End If

            ' Build from Agent Connections
            BuildDestinationConfigsFromAgentConnections()

        Catch ex As Exception
            SPI_AssertErrAttach(ex, "", "")
            AssertedCaught = True
            Throw
        Finally
            ' Runs after the body has added destinations from agent connections. If any
            ' destination other than named pipes exists, the GoTo skips creation. Otherwise a
            ' default TCP AgentConfig is created, and CreateDefaultAgentConfigs may call
            ' BuildDestinationConfigs again with CreateDefault False, which does not create
            ' defaults again.
            If CreateDefault AndAlso Not AssertedCaught Then
                If DestinationConfigs.Count Then
                    If (From d In DestinationConfigs Where d.BindingType <> BindingTypes.NamedPipes).Select(Function(d) True).FirstOrDefault Then
                        GoTo Done
                    End If
                End If
                ' Only default TCP connections initated.
                CreateDefaultAgentConfigs(ComputerName, AgentConfig_Flags.AllowExportLocally)
            End If
' Reached on both paths, including the GoTo, so SPIExit always pairs with the SPIEnter above.
Done:
            cSPI.SPIExit(FirstCallId)
        End Try
    End Sub

    Private Sub BuildDestinationConfigsFromAgentConnections()
        Dim FirstCallId As Int32
        Try

            FirstCallId = cSPI.SPIEnter(ModuleName & ".BuildDestinationConfigsFromAgentConnections",
                                        SPIBase.EnterExitTraceLevels.Low)

            ' Resets the exchange choice so this build picks it afresh. DestinationConfigs itself
            ' is not cleared, so entries from earlier builds stay in place and are matched by the
            ' duplicate checks below.
            _DestExchangeConfig = Nothing


            ' LocalServiceConfigIds is a list of ServiceConfig's local to this machine.
            Dim LocalServiceConfigIds As List(Of Guid) = (From s In clsSPIComConfig.s_DBConfig.ServiceConfigs
                                                          Where s.ComputerName.ToUpperInvariant = SPIStdBaseWLib.MachineName.LocalMachine.ComputerNameUpper
                                                          Order By s.AlterDate Descending
                                                          Select s.ServiceConfigId).Distinct.ToList

            ' Ids of every ServiceConfigs row with this computer's name, compared upper-cased.
            ' Both id lists are used through Contains, so only membership matters when filtering
            ' the join.
            Dim DestServiceConfigIds As List(Of Guid) = (From s In clsSPIComConfig.s_DBConfig.ServiceConfigs
                                                         Where s.ComputerName.ToUpperInvariant = Me.ComputerNameUpper
                                                         Order By s.ComputerName, s.AlterDate Descending
                                                         Select s.ServiceConfigId).Distinct.ToList

            ' Build list of Agent Configs supporting the clients
            Dim DestAgentConfigs = (From a In clsSPIComConfig.s_DBConfig.AgentConfigs
                                    Join c In clsSPIComConfig.s_DBConfig.AgentConnections _
                                        On a.AgentConfigId Equals c.RouteAgentConfigId _
                                    Where LocalServiceConfigIds.Contains(c.SourceServiceConfigId) _
                                        AndAlso DestServiceConfigIds.Contains(a.ServiceConfigId) _
                                    Order By c.Priority, a.BindingType, a.EncryptionType, c.AlterDate Descending _
                                    Select a, c).ToList
            ' Logs the sizes of the three lists. This helps explain why no destinations were
            ' added, for example when no local service config has any connection to this computer.
            If cSPI.cSPILog.LogIsActive Then
                cSPI.cSPILog.InsertMsg(String.Format("From AgentConnections: LocalServiceConfigIds.Count={0:n0}, DestServiceConfigIds.Count={1:n0}, DestAgentConfigs.Count={2:n0}",
                                                     LocalServiceConfigIds.Count,
                                                     DestServiceConfigIds.Count,
                                                     DestAgentConfigs.Count),
                                       True, True)
            End If

            ' Add AgentConnection details to outbound connections.
            For Each AgentConfig In DestAgentConfigs
                ' Joined rows are ordered by connection priority, then binding, encryption and
                ' newest AlterDate. The first row for each resolved combination becomes the
                ' destination, and later duplicates are skipped. Here a port of 0 resolves to
                ' DefaultTCPPort only for NetTcp, and to 80 for any other binding.
                Dim PortNumber As Integer = AgentConfig.a.PortNumber
                Dim EncryptionType As Integer
                If PortNumber = 0 Then
                    PortNumber = If(AgentConfig.a.BindingType = BindingTypes.NetTcp, clsSPIComConfig.DefaultTCPPort, 80)
                End If
                EncryptionType = AgentConfig.a.EncryptionType
                If EncryptionType = 0 Then
                    EncryptionType = ConnectionConfig.DefaultEncryptionType
                End If
                ' Skips a combination already in DestinationConfigs, comparing against the
                ' resolved port and encryption of the existing entries.
                If (From c In DestinationConfigs _
                    Where c.BindingType = AgentConfig.a.BindingType AndAlso
                        c.EncryptionTypeResolved = EncryptionType AndAlso
                        c.PortResolved = PortNumber).Select(Function(d) True).FirstOrDefault Then
                    'Found existing connection configured for this config
                Else

                    ' Also skips the combination when it matches DestExchangeConfig.
                    If DestExchangeConfig IsNot Nothing AndAlso
                        DestExchangeConfig.BindingType = AgentConfig.a.BindingType AndAlso
                        DestExchangeConfig.EncryptionTypeResolved = EncryptionType AndAlso
                        DestExchangeConfig.PortResolved = PortNumber Then
                        ' Do nothing, the exchange config already covers this connection
                    Else
                        If cSPI.cSPILog.LogIsActive Then
                            cSPI.cSPILog.InsertMsg("Adding OutboundConnection from AgentConnection reference.", True, True)
                        End If
                        ' Add DestinationConfig with AgentConnection information
                        Dim cOutboundConnection As New OutboundConnection(Me, AgentConfig.a, AgentConfig.c)
                        If Not clsSPIComConfig.ForLocalConfigUtility Then
                            ' AndAlso binds tighter than OrElse here. While no exchange config is
                            ' set, this takes the first connection enabled for configuration, and
                            ' any NamedPipes connection replaces the current choice. In the local
                            ' config utility no exchange config is chosen at all.
                            If cOutboundConnection.EnableUseForConfiguration AndAlso
                                Me.DestExchangeConfig Is Nothing OrElse
                                cOutboundConnection.BindingType = BindingTypes.NamedPipes Then
                                ' Set the Exchange Config to the first TCP connection enabled for configuration OR simply the first NamedPipe
                                _DestExchangeConfig = cOutboundConnection
                            End If
                        End If
                        DestinationConfigs.Add(cOutboundConnection)
                    End If
                End If
            Next

            ' Second pass, skipped in the local config utility. The left join with DefaultIfEmpty
            ' gives c as Nothing only when no connection from a local service config routes
            ' through an agent config. The query therefore keeps this computer's unconnected agent
            ' configs, and each gets a default AgentConnection and an outbound entry.
            If Not clsSPIComConfig.ForLocalConfigUtility Then
                ' If there is no AgentConnection to this computer, then at least
                ' create connection defaults to this machine.

                ' Find the possible connections
                Dim ComputerAgentConfigs As List(Of DBAgentConfig.AgentConfigsRow) = _
                    (From a In clsSPIComConfig.s_DBConfig.AgentConfigs _
                     From c In clsSPIComConfig.s_DBConfig.AgentConnections.Where(Function(x) x.RouteAgentConfigId = a.AgentConfigId AndAlso
                                                                                    LocalServiceConfigIds.Contains(x.SourceServiceConfigId)).DefaultIfEmpty _
                     Where c Is Nothing _
                        AndAlso DestServiceConfigIds.Contains(a.ServiceConfigId) _
                     Select a).ToList


                Dim LocalServiceConfigId As Guid
                Dim LocalComputerConfig As ComputerConfig

                ' New connections start from the local machine's service config. For a remote
                ' computer, that config comes from FindOrCreateComputerConfig on the shared
                ' SPIComConfig.
                If ComputerNameUpper = MachineName.LocalMachine.ComputerNameUpper Then
                    LocalComputerConfig = Me
                Else
                    LocalComputerConfig = clsSPIComConfig.FindOrCreateComputerConfig(MachineName.LocalMachine.ComputerName)
                End If
                LocalServiceConfigId = LocalComputerConfig.ServiceConfigId

                For Each AgentConfig In ComputerAgentConfigs

                    ' With a single candidate it is always used. With several, any candidate
                    ' flagged IsScheduleService is skipped.
                    If ComputerAgentConfigs.Count <= 1 OrElse (AgentConfig.Flags And AgentConfig_Flags.IsScheduleService) = 0 Then
                        Dim EncryptionType As Integer
                        Dim PortNumber As Integer = AgentConfig.PortNumber
                        If PortNumber = 0 Then
                            PortNumber = If(AgentConfig.BindingType = BindingTypes.NetTcp, clsSPIComConfig.DefaultTCPPort, 80)
                        End If
                        EncryptionType = AgentConfig.EncryptionType
                        If EncryptionType = 0 Then
                            EncryptionType = ConnectionConfig.DefaultEncryptionType
                        End If
                        ' Uses the same port and encryption resolution and the same duplicate
                        ' checks as the first pass, so a combination already present is never
                        ' connected twice.
                        If (From c In DestinationConfigs Where c.BindingType = AgentConfig.BindingType AndAlso
                                c.EncryptionTypeResolved = EncryptionType AndAlso
                                c.PortResolved = PortNumber).Select(Function(d) True).FirstOrDefault Then
                            'Found existing connection configured for this config
                        Else
                            ' Autocreate default Outbound connection.

                            If DestExchangeConfig IsNot Nothing AndAlso
                                DestExchangeConfig.BindingType = AgentConfig.BindingType AndAlso
                                DestExchangeConfig.EncryptionTypeResolved = EncryptionType AndAlso
                                DestExchangeConfig.PortResolved = PortNumber Then
                                ' Do nothing, the exchange config already covers this connection
                            Else
                                ' New connections get Priority 100, an AlterDate of DBDateZero and
                                ' a fresh ConnectionId. Their Dest and Route ids point at this
                                ' computer's service config, and their Source id points at the
                                ' local one.
                                Dim newAgentConnectionRow As DBAgentConfig.AgentConnectionsRow
                                newAgentConnectionRow = clsSPIComConfig.s_DBConfig.AgentConnections.NewAgentConnectionsRow
                                With newAgentConnectionRow
                                    .AccessName = AgentConfig.AccessName
                                    .AlterDate = SPIBase.DBDateZero
                                    .BestBytesPerMS = 0
                                    .Compression = 0
                                    .ConnectionId = Guid.NewGuid
                                    .DestServiceConfigId = ServiceConfigId
                                    .Flags = 1
                                    .Latency = 0
                                    .LimitBytesPerMS = 0
                                    .LimitPercentOfNet = 1.0
                                    .PerformanceTestDate = SPIBase.DBDateZero
                                    .Priority = 100
                                    .RouteAgentConfigId = AgentConfig.AgentConfigId
                                    .RouteServiceConfigId = ServiceConfigId
                                    .SendIPAddress = ""
                                    .SourceServiceConfigId = LocalServiceConfigId
                                    .TimeoutSeconds = 0
                                End With
                                clsSPIComConfig.s_DBConfig.AgentConnections.AddAgentConnectionsRow(newAgentConnectionRow)
                                ' AcceptChanges on the table marks this row, and any other pending
                                ' row in AgentConnections, as Unchanged. Those rows then no longer
                                ' count as additions in the dataset's change tracking.
                                clsSPIComConfig.s_DBConfig.AgentConnections.AcceptChanges()
                                If cSPI.cSPILog.LogIsActive Then
                                    cSPI.cSPILog.InsertMsg(String.Format("Created default AgentConnectionsRow from {0} to AccessName={1}, EncryptionType={2}",
                                                       MachineName.LocalMachine.ComputerName,
                                                       newAgentConnectionRow.AccessName,
                                                       CType(AgentConfig.EncryptionType, EncryptionTypes)), True, True)
                                End If
                                ' Built from the agent config and the row just added. A later
                                ' rebuild then finds a connection for this agent config in the
                                ' first join, instead of creating another one.
                                Dim cOutboundConnection As New OutboundConnection(Me, AgentConfig, newAgentConnectionRow)
                                If Not clsSPIComConfig.ForLocalConfigUtility Then
                                    If cOutboundConnection.EnableUseForConfiguration AndAlso
                                        Me.DestExchangeConfig Is Nothing OrElse
                                        cOutboundConnection.BindingType = BindingTypes.NamedPipes Then
                                        ' Set the Exchange Config to the first TCP connection enabled for configuration OR simply the first NamedPipe
                                        _DestExchangeConfig = cOutboundConnection
                                    End If
                                End If
                                DestinationConfigs.Add(cOutboundConnection)
                            End If
                        End If
                    End If
                Next
            End If

            ' Fallback when no exchange config was chosen. It takes the first destination whose
            ' EncryptionType is All, or else the first destination in list order. With an empty
            ' list, DestExchangeConfig stays Nothing.
            If Not clsSPIComConfig.ForLocalConfigUtility Then
                ' Wrap up by creating a default destination
                If DestExchangeConfig Is Nothing AndAlso
                    DestinationConfigs.Count > 0 Then
                    _DestExchangeConfig = (From c In DestinationConfigs Where c.EncryptionType = EncryptionTypes.All Select c).FirstOrDefault
                    If DestExchangeConfig Is Nothing Then
                        _DestExchangeConfig = DestinationConfigs.Item(0)
                    End If
                End If
            End If
        Catch ex As Exception
            SPI_AssertErrAttach(ex, "", "")
            Throw
        Finally
            cSPI.SPIExit(FirstCallId)
        End Try
    End Sub


    ''' <summary>
    ''' Returns Nothing for any computer other than the local machine, so callers must check the
    ''' result. The lookup takes the first NamedPipes AgentConfig in the whole table, without
    ''' filtering by ServiceConfigId. When such a row exists, the returned connection has no
    ''' AgentConnection row.
    ''' </summary>
    Private Function AddNamedPipesConnection() As OutboundConnection
        Dim FirstCallId As Int32
        Dim cOutboundConnection As OutboundConnection = Nothing
        If ComputerNameUpper = MachineName.LocalMachine.ComputerNameUpper Then
            Try

                FirstCallId = cSPI.SPIEnter(ModuleName & ".AddNamedPipesConnection",
                                            SPIBase.EnterExitTraceLevels.Low)

                Dim LocalConnectionConnectionRow As DBAgentConfig.AgentConnectionsRow = Nothing

                Dim LocalConnectionAgentRow As DBAgentConfig.AgentConfigsRow = (From c In clsSPIComConfig.s_DBConfig.AgentConfigs
                                                                               Where c.BindingType = BindingTypes.NamedPipes
                                                                               Select c).FirstOrDefault

                ' Creates a Windows-encrypted named-pipe AgentConfig and a Priority 0
                ' AgentConnection whose source, route and destination are all this service config.
                ' Each row is accepted, so it is stored as Unchanged.
                If LocalConnectionAgentRow Is Nothing Then
                    ' Create default Named Pipes AgentConfigRow and AgentConnectionRow
                    Dim newAgentRow As DBAgentConfig.AgentConfigsRow = clsSPIComConfig.s_DBConfig.AgentConfigs.NewAgentConfigsRow
                    With newAgentRow
                        .AccessName = MachineName.LocalMachine.ComputerName
                        .AgentConfigId = Guid.NewGuid
                        .AlterDate = SPIBase.DBDateZero
                        .AlterUser = "Default"
                        .BindingType = BindingTypes.NamedPipes
                        .EncryptionType = EncryptionTypes.Windows
                        .Flags = AgentConfig_Flags.AllowExportLocally
                        .LimitBytesPerMS = 0
                        .LimitPercentOfNet = 1.0
                        .PortNumber = 0
                        .ProductId = 0
                        .ServiceConfigId = Me.ServiceConfigId
                        .TimeoutSeconds = 0
                    End With
                    clsSPIComConfig.s_DBConfig.AgentConfigs.AddAgentConfigsRow(newAgentRow)
                    newAgentRow.AcceptChanges()

                    ' Add AgentConnections row to go with default AgentConfigsRow
                    Dim newAgentConnectionRow As DBAgentConfig.AgentConnectionsRow
                    newAgentConnectionRow = clsSPIComConfig.s_DBConfig.AgentConnections.NewAgentConnectionsRow
                    With newAgentConnectionRow
                        .AccessName = newAgentRow.AccessName
                        .AlterDate = SPIBase.DBDateZero
                        .BestBytesPerMS = 0
                        .Compression = 0
                        .ConnectionId = Guid.NewGuid
                        .DestServiceConfigId = Me.ServiceConfigId
                        ' Connection Flags
                        .Flags = 1
                        .Latency = 0
                        .LimitBytesPerMS = 0
                        .LimitPercentOfNet = 1.0
                        .PerformanceTestDate = SPIBase.DBDateZero
                        ' Connection Priority
                        .Priority = 0
                        .RouteAgentConfigId = newAgentRow.AgentConfigId
                        .RouteServiceConfigId = Me.ServiceConfigId
                        .SendIPAddress = ""
                        ' Connection Source Service ConfigId
                        .SourceServiceConfigId = Me.ServiceConfigId
                        .TimeoutSeconds = 0
                    End With
                    clsSPIComConfig.s_DBConfig.AgentConnections.AddAgentConnectionsRow(newAgentConnectionRow)
                    newAgentConnectionRow.AcceptChanges()

                    LocalConnectionAgentRow = newAgentRow
                    LocalConnectionConnectionRow = newAgentConnectionRow
                End If
                cOutboundConnection = New OutboundConnection(Me, LocalConnectionAgentRow, LocalConnectionConnectionRow)
            Catch ex As Exception
                SPI_AssertErrAttach(ex, "", "")
                Throw
            Finally
                ' SPIEnter and SPIExit are called only inside the local-machine branch, so a
                ' remote computer returns Nothing without any trace entry.
                cSPI.SPIExit(FirstCallId)

            End Try
        End If
        Return cOutboundConnection
    End Function

    ''' <summary>Returns a list of Computer access names an outbound connection can be established with</summary>
    ''' <returns>Comma separated access names</returns>
    Public ReadOnly Property AccessNames() As String
        Get
            ' Distinct uses case-sensitive string equality, so names that differ only in case are
            ' listed separately. With no destinations the result is an empty string. Two
            ' destinations on HOST and one on HOST2 give "HOST, HOST2".
            Dim JoinedNames As String = ""

            Dim AccessNamesList As List(Of String) = (From a As OutboundConnection In Me.DestinationConfigs Select a.AccessName).Distinct.ToList


            If AccessNamesList.Count > 0 Then
                JoinedNames = String.Join(", ", AccessNamesList.ToArray)
            End If

            Return JoinedNames
        End Get
    End Property

    ''' <summary>Create rows in AgentConfigs and AgentConnections, plus a matching
    ''' set of rows in the remote machine's tables if they are needed.</summary>
    ''' <param name="AccessName">String ComputerName or AccessName</param>
    ''' <param name="ConfigFlags">Agent config flags</param>
    ''' <param name="BindingType">Binding type</param>
    ''' <param name="EncryptionType">Encryption type</param>
    ''' <param name="PortNumber">Integer port number.  0 = automatic</param>
    Private Sub CreateDefaultAgentConfigs(ByVal AccessName As String,
                                          ByVal ConfigFlags As AgentConfig_Flags,
                                          Optional ByVal BindingType As BindingTypes = BindingTypes.Tcp,
                                          Optional ByVal EncryptionType As EncryptionTypes = EncryptionTypes.Default,
                                          Optional ByVal PortNumber As Integer = 0)
        ' Can create two AgentConfigs: an active one, unless OutboundStatusOnly is set, and a
        ' passive one flagged UseAsConfiguration. Each gets a matching AgentConnection from the
        ' local machine when required. Destinations are rebuilt at the end if this computer has no
        ' network listen ports.
        Dim FirstCallId As Int32
        Try

            FirstCallId = cSPI.SPIEnter(ModuleName & ".CreateDefaultAgentConfigs",
                                        SPIBase.EnterExitTraceLevels.Low)

            ' Len treats Nothing as empty, so both Nothing and an empty string fall back to
            ' ComputerName.
            If Len(AccessName) = 0 Then
                AccessName = ComputerName
            End If
            ' Every call without IsLegacyOrDiskless ends up with AllowExportLocally set, so in
            ' that case the active row's AlterDate below becomes DBDateZero.
            If (ConfigFlags And AgentConfig_Flags.IsLegacyOrDiskless) = 0 Then
                ConfigFlags = ConfigFlags Or AgentConfig_Flags.AllowExportLocally
            End If

            Dim cnactiveFs As DBAgentConfig.AgentConfigsRow = Nothing

            If Not clsSPIComConfig.OutboundStatusOnly Then
                cnactiveFs = clsSPIComConfig.s_DBConfig.AgentConfigs.NewAgentConfigsRow
                With cnactiveFs
                    .AccessName = AccessName
                    .AgentConfigId = Guid.NewGuid
                    .AlterDate = DateTime.UtcNow
                    .AlterUser = "System"
                    .BindingType = BindingType
                    .EncryptionType = CInt(EncryptionType)
                    .Flags = ConfigFlags
                    ' DBDateZero overwrites the UtcNow value set above whenever AllowExportLocally
                    ' is present in the flags.
                    If (ConfigFlags And AgentConfig_Flags.AllowExportLocally) > 0 Then
                        .AlterDate = SPIBase.DBDateZero ' Force mechanism to listen for changes.
                    End If
                    .LimitBytesPerMS = 0
                    .LimitPercentOfNet = 1.0
                    .PortNumber = PortNumber
                    .ProductId = 0
                    .ServiceConfigId = ServiceConfigId
                    .TimeoutSeconds = 0
                End With
                clsSPIComConfig.s_DBConfig.AgentConfigs.AddAgentConfigsRow(cnactiveFs)
                cnactiveFs.AcceptChanges()

                If cSPI.cSPILog.LogIsActive Then
                    cSPI.cSPILog.InsertMsg(String.Format("Created default AgentConfigsRow ComputerName={0}", ComputerName), True, True)
                End If
            End If

            Dim cnpassiveFs As DBAgentConfig.AgentConfigsRow = Nothing
            ' The passive row is skipped when the caller already asked for a configuration row, or
            ' when the encryption equals DefaultConfigEncryptionType. Its flags always include
            ' UseAsConfiguration and AllowExportLocally, and its AlterDate is DBDateZero.
            If (ConfigFlags And AgentConfig_Flags.UseAsConfiguration) = 0 _
              AndAlso EncryptionType <> ConnectionConfig.DefaultConfigEncryptionType Then
                cnpassiveFs = clsSPIComConfig.s_DBConfig.AgentConfigs.NewAgentConfigsRow
                With cnpassiveFs
                    .AccessName = AccessName
                    .AgentConfigId = Guid.NewGuid
                    .AlterDate = SPIBase.DBDateZero
                    .AlterUser = "System"
                    .BindingType = BindingType
                    .EncryptionType = CInt(EncryptionType)
                    .Flags = ConfigFlags Or AgentConfig_Flags.UseAsConfiguration Or AgentConfig_Flags.AllowExportLocally
                    .LimitBytesPerMS = 0
                    .LimitPercentOfNet = 1.0
                    .PortNumber = PortNumber
                    .ProductId = 0
                    .ServiceConfigId = Me.ServiceConfigId
                    .TimeoutSeconds = 0
                End With
                clsSPIComConfig.s_DBConfig.AgentConfigs.AddAgentConfigsRow(cnpassiveFs)
                cnpassiveFs.AcceptChanges()
                If cSPI.cSPILog.LogIsActive Then
                    cSPI.cSPILog.InsertMsg(String.Format("Created config default AgentConfigsRow ComputerName={0}", ComputerName), True, True)
                End If
            End If

            ' Connection rows are added for a remote computer, or for any program other than FSC
            ' or FSN. For an FSC or FSN program on the local machine, only the AgentConfigs are
            ' created. AndAlso binds tighter than OrElse, so the two program tests form one
            ' condition.
            If ComputerNameUpper <> MachineName.LocalMachine.ComputerNameUpper _
              OrElse cSPI.SPIProgramId <> SPIBase.SPIProgramIds.FSC _
                AndAlso cSPI.SPIProgramId <> SPIBase.SPIProgramIds.FSN Then

                Dim LocalServiceConfigId As Guid = Me.ServiceConfigId
                ' The initial value is replaced by the local machine's service config id returned
                ' from FindOrCreateServiceConfig2. That id becomes the source of each new
                ' connection.
                LocalServiceConfigId = clsSPIComConfig.FindOrCreateServiceConfig2(MachineName.LocalMachine.ComputerName, False, "", AgentConfig_Flags.AllowExportLocally, BindingTypes.Tcp, EncryptionTypes.Default, 0, Server_ServiceConfigsFlags.None).ServiceConfigId

                ' Create default connections from the local machine to this computer.

                If cnactiveFs IsNot Nothing Then
                    ' Create an AgentConnection to go with our matching AgentConfig
                    Dim newAgentConnectionRow As DBAgentConfig.AgentConnectionsRow
                    ' Priority 100 and DBDateZero match the defaults used for new connections in
                    ' BuildDestinationConfigsFromAgentConnections. The connection routes through
                    ' the active agent config just created.
                    newAgentConnectionRow = clsSPIComConfig.s_DBConfig.AgentConnections.NewAgentConnectionsRow
                    With newAgentConnectionRow
                        .AccessName = AccessName
                        .AlterDate = SPIBase.DBDateZero
                        .BestBytesPerMS = 0
                        .Compression = 0
                        .ConnectionId = Guid.NewGuid
                        .DestServiceConfigId = Me.ServiceConfigId
                        .Flags = 1
                        .Latency = 0
                        .LimitBytesPerMS = 0
                        .LimitPercentOfNet = 1.0
                        .PerformanceTestDate = SPIBase.DBDateZero
                        .Priority = 100
                        .RouteAgentConfigId = cnactiveFs.AgentConfigId
                        .RouteServiceConfigId = Me.ServiceConfigId
                        .SendIPAddress = ""
                        .SourceServiceConfigId = LocalServiceConfigId
                        .TimeoutSeconds = 0
                    End With
                    clsSPIComConfig.s_DBConfig.AgentConnections.AddAgentConnectionsRow(newAgentConnectionRow)
                    clsSPIComConfig.s_DBConfig.AgentConnections.AcceptChanges()
                    If cSPI.cSPILog.LogIsActive Then
                        cSPI.cSPILog.InsertMsg(String.Format("Created default AgentConnectionsRow from {0} to AccessName={1}, EncryptionType={2}",
                                                             MachineName.LocalMachine.ComputerName,
                                                             newAgentConnectionRow.AccessName, CType(cnactiveFs.EncryptionType, EncryptionTypes)), True, True)
                    End If

                End If


                ' Builds the same connection row for the passive config and routes it through that
                ' config. The two rows differ only in RouteAgentConfigId and ConnectionId.
                If cnpassiveFs IsNot Nothing Then
                    Dim newAgentConnectionRow As DBAgentConfig.AgentConnectionsRow = clsSPIComConfig.s_DBConfig.AgentConnections.NewAgentConnectionsRow
                    With newAgentConnectionRow
                        .AccessName = AccessName
                        .AlterDate = SPIBase.DBDateZero
                        .BestBytesPerMS = 0
                        .Compression = 0
                        .ConnectionId = Guid.NewGuid
                        .DestServiceConfigId = Me.ServiceConfigId
                        .Flags = 1
                        .Latency = 0
                        .LimitBytesPerMS = 0
                        .LimitPercentOfNet = 1.0
                        .PerformanceTestDate = SPIBase.DBDateZero
                        .Priority = 100
                        ' Connection Route through Agent Route
                        .RouteAgentConfigId = cnpassiveFs.AgentConfigId
                        .RouteServiceConfigId = Me.ServiceConfigId
                        .SendIPAddress = ""
                        ' New Connection Source Service ConfigId becomes LocalMachine ServiceConfigId
                        .SourceServiceConfigId = LocalServiceConfigId
                        .TimeoutSeconds = 0
                    End With
                    clsSPIComConfig.s_DBConfig.AgentConnections.AddAgentConnectionsRow(newAgentConnectionRow)
                    clsSPIComConfig.s_DBConfig.AgentConnections.AcceptChanges()
                    If cSPI.cSPILog.LogIsActive Then
                        cSPI.cSPILog.InsertMsg(String.Format("Created default AgentConnectionsRow from {0} to AccessName={1}, EncryptionType={2}",
                                                             MachineName.LocalMachine.ComputerName,
                                                             newAgentConnectionRow.AccessName, CType(cnpassiveFs.EncryptionType, EncryptionTypes)), True, True)
                    End If

                End If
            End If

            ' OK AgentConfigRows exist to drive the new connectionconfigs.
            If Me.ListenPorts Is Nothing _
               OrElse (Me.ListenPorts.Count = 1 _
                  AndAlso Me.ListenPorts.Item(0).BindingType = BindingTypes.NamedPipes) Then
                ' Passing False stops BuildDestinationConfigs from calling back here for defaults.
                ' When called from InitializeListenPorts, ListenPorts holds only the named-pipe
                ' entry, so destinations are rebuilt. Once network listen ports exist, this step
                ' is skipped.
                BuildDestinationConfigs(False)
            End If

        Catch ex As Exception
            SPI_AssertErrAttach(ex, "", "")
            Throw
        Finally
            cSPI.SPIExit(FirstCallId)
        End Try
    End Sub

    ''' <summary>
    ''' Copied from the ServiceConfigs row. For a newly added row it is the shared s_DBGuid.
    ''' </summary>
    Private _DBGUID As Guid
    Public ReadOnly Property DBGUID() As Guid
        Get
            Return _DBGUID
        End Get
    End Property

    ''' <summary>
    ''' Sorted copy of the destinations, refilled by SortOutboundConnections and cleared in the
    ''' constructor when listen ports are loaded. LoadCurrentConnectionConfig takes its first entry.
    ''' </summary>
    Private _AvailableConnectionConfigs As New List(Of OutboundConnection)
    Public ReadOnly Property AvailableConnectionConfigs() As List(Of OutboundConnection)
        Get
            Return _AvailableConnectionConfigs
        End Get
    End Property

    Private Sub SortOutboundConnections()
        Dim FirstCallId As Int32
        Try


            ' GetCurrentMethod.Name yields SortOutboundConnections, so the trace name follows the
            ' same ModuleName.Method form as the other methods.
            FirstCallId = cSPI.SPIEnter(ModuleName & "." & MethodInfo.GetCurrentMethod.Name,
                                        SPIBase.EnterExitTraceLevels.Low)
            Me.AvailableConnectionConfigs.Clear()
            ' Orders by Priority, then BindingType, then Port, with lower values first. For
            ' example, Priority 0 sorts before Priority 100, and ties go to the lower BindingType
            ' value. An exchange config not among the destinations is appended last, so it is only
            ' the first choice when the list is otherwise empty.
            Me.AvailableConnectionConfigs.AddRange(From c In Me.DestinationConfigs _
                                                   Order By c.Priority, c.BindingType, c.Port _
                                                   Select c)
            If DestExchangeConfig IsNot Nothing AndAlso Not Me.AvailableConnectionConfigs.Contains(DestExchangeConfig) Then
                Me.AvailableConnectionConfigs.Add(DestExchangeConfig)
            End If

            If cSPI.cSPILog.LogIsActive Then
                cSPI.cSPILog.InsertMsg(Me.ToString, True, True)
            End If
        Catch ex As Exception
            SPI_AssertErrAttach(ex, "", "")
            Throw
        Finally
            cSPI.SPIExit(FirstCallId)
        End Try
    End Sub

    Private _CurrentConnectionConfig As OutboundConnection
    Public Property CurrentConnectionConfig() As OutboundConnection
        Get
            Return _CurrentConnectionConfig
        End Get
        Set(value As OutboundConnection)
            ' Compares by reference, so assigning the same object again neither stores nor logs.
            ' Different objects with equal settings still count as a change.
            If value IsNot _CurrentConnectionConfig Then
                _CurrentConnectionConfig = value
                If cSPI.cSPILog.LogIsActive Then
                    If _CurrentConnectionConfig Is Nothing Then
                        cSPI.cSPILog.InsertMsg(String.Format("CurrentConnectionConfig on {0} changed to Nothing", Me.ComputerName), True, True)
                    Else
                        cSPI.cSPILog.InsertMsg(String.Format("CurrentConnectionConfig on {0} changed to {1} Port {2}, {3}, AgentConfigId={4}",
                                                             Me.ComputerName,
                                                             _CurrentConnectionConfig.BindingType,
                                                             _CurrentConnectionConfig.PortResolved,
                                                             _CurrentConnectionConfig.EncryptionTypeResolved,
                                                             _CurrentConnectionConfig.AgentConfigId
                                                             ), True, True)
                    End If
                End If
            End If
        End Set
    End Property

    Private Sub LoadCurrentConnectionConfig()
        Dim FirstCallId As Int32
        Try


            FirstCallId = cSPI.SPIEnter(ModuleName & "." & MethodInfo.GetCurrentMethod.Name,
                                        SPIBase.EnterExitTraceLevels.Low)
            ' Count is an Integer used as a condition, so any nonzero count is True. Listen ports
            ' take precedence over destinations. The field is set directly rather than through the
            ' property setter, so this method writes its own log line.
            If Me.ListenPorts IsNot Nothing AndAlso Me.ListenPorts.Count Then
                ' Highest priority is to listen on local named pipes, prior to connecting to destination.
                _CurrentConnectionConfig = Me.ListenPorts(0)
                If cSPI.cSPILog.LogIsActive Then
                    cSPI.cSPILog.InsertMsg(String.Format("CurrentConnectionConfig on {0} changed to {1} Port {2}, {3}, AgentConfigId={4}",
                                                         Me.ComputerName,
                                                         _CurrentConnectionConfig.BindingType,
                                                         _CurrentConnectionConfig.PortResolved,
                                                         _CurrentConnectionConfig.EncryptionTypeResolved,
                                                         _CurrentConnectionConfig.AgentConfigId
                                                         ), True, True)
                End If
            Else
                ' The local variable has the same name as the property and holds the same list.
                Dim AvailableConnectionConfigs As List(Of OutboundConnection) = Me.AvailableConnectionConfigs
                If AvailableConnectionConfigs IsNot Nothing AndAlso AvailableConnectionConfigs.Count Then
                    ' Get default from AvailableConnectionConfigs, which puts the DestExchangeConfig last in line, after
                    ' locally defined connectionconfigs.
                    _CurrentConnectionConfig = AvailableConnectionConfigs(0)
                    If cSPI.cSPILog.LogIsActive Then
                        cSPI.cSPILog.InsertMsg(String.Format("CurrentConnectionConfig on {0} changed to {1} Port {2}, {3}, AgentConfigId={4}",
                                                             Me.ComputerName,
                                                             _CurrentConnectionConfig.BindingType,
                                                             _CurrentConnectionConfig.PortResolved,
                                                             _CurrentConnectionConfig.EncryptionTypeResolved,
                                                             _CurrentConnectionConfig.AgentConfigId
                                                             ), True, True)
                    End If
                End If
            End If
        Catch ex As Exception
            SPI_AssertErrAttach(ex, "", "")
            Throw
        Finally
            cSPI.SPIExit(FirstCallId)
        End Try
    End Sub
    Public ReadOnly Property CurConnAccessName() As String
        Get
            ' Without a current connection, the computer name itself is used as the address.
            If CurrentConnectionConfig Is Nothing Then
                Return Me.ComputerName
            Else
                Return CurrentConnectionConfig.AccessName
            End If
        End Get
    End Property


    Public Property CurConnLastDestFailureTime() As DateTime
        Get
            ' Reads DBDateZero and ignores writes while no connection is current.
            If CurrentConnectionConfig Is Nothing Then
                Return SPIBase.DBDateZero
            Else
                Return CurrentConnectionConfig.LastDestFailureTime
            End If
        End Get
        Set(value As DateTime)
            If CurrentConnectionConfig IsNot Nothing Then
                CurrentConnectionConfig.LastDestFailureTime = value
            End If
        End Set
    End Property

    Public ReadOnly Property CurConnLimitBytesPerMS() As Double
        Get
            ' Uses the smaller nonzero limit and treats 0 as unset. Connection 500 and computer
            ' 200 give 200. Connection 0 and computer 200 give 200. Connection 500 and computer 0
            ' give 500. Both 0 give 0.
            Dim LimitBytesPerMS As Double = 0
            If CurrentConnectionConfig IsNot Nothing Then
                LimitBytesPerMS = CurrentConnectionConfig.LimitBytesPerMS
            End If
            If LimitBytesPerMS = 0 Then
                LimitBytesPerMS = DestLimitBytesPerMS
            ElseIf DestLimitBytesPerMS <> 0.0 AndAlso DestLimitBytesPerMS < LimitBytesPerMS Then
                LimitBytesPerMS = DestLimitBytesPerMS
            End If
            Return LimitBytesPerMS
        End Get
    End Property

    Public ReadOnly Property CurConnLimitPercentOfNet() As Double
        Get
            ' With no current connection, 1.0 is returned, the same full-network default that new
            ' rows receive.
            If CurrentConnectionConfig Is Nothing Then
                Return 1.0
            Else
                Return CurrentConnectionConfig.LimitPercentOfNet
            End If
        End Get
    End Property


    ''' <summary>
    ''' When no connection is current, the CurConn properties fall back to fixed defaults: Tcp
    ''' binding, DefaultEncryptionType, port 0, no routing service and empty ids.
    ''' </summary>
    Public ReadOnly Property CurConnBindingType() As BindingTypes
        Get
            If CurrentConnectionConfig Is Nothing Then
                Return BindingTypes.Tcp
            Else
                Return CurrentConnectionConfig.BindingType
            End If
        End Get
    End Property

    Public ReadOnly Property CurConnEncryptionType() As EncryptionTypes
        Get
            If CurrentConnectionConfig Is Nothing Then
                Return ConnectionConfig.DefaultEncryptionType
            Else
                Return CurrentConnectionConfig.EncryptionTypeResolved
            End If
        End Get
    End Property

    Public ReadOnly Property CurConnPort() As Integer
        Get
            If CurrentConnectionConfig Is Nothing Then
                Return 0
            Else
                Return CurrentConnectionConfig.PortResolved
            End If
        End Get
    End Property


    Public ReadOnly Property CurConnTimeoutSeconds() As Integer
        Get
            ' A connection timeout of 0 falls back to the computer's TimeoutSeconds, so 0 at both
            ' levels returns 0.
            If CurrentConnectionConfig Is Nothing _
               OrElse CurrentConnectionConfig.TimeoutSeconds = 0 Then
                Return Me.TimeoutSeconds

            Else
                Return CurrentConnectionConfig.TimeoutSeconds
            End If
        End Get
    End Property


    Public ReadOnly Property CurConnNeedRoutingService() As Boolean
        Get
            If CurrentConnectionConfig Is Nothing Then
                Return False
            Else
                Return CurrentConnectionConfig.NeedRoutingService
            End If
        End Get
    End Property


    Public ReadOnly Property CurConnAgentConfigId() As Guid
        Get
            If CurrentConnectionConfig Is Nothing Then
                Return Guid.Empty
            Else
                Return CurrentConnectionConfig.AgentConfigId
            End If
        End Get
    End Property

    Public ReadOnly Property CurConnDestinationConfigId() As Guid
        Get
            If CurrentConnectionConfig Is Nothing Then
                Return Guid.Empty
            Else
                Return CurrentConnectionConfig.DestinationConfigId
            End If
        End Get
    End Property

    Public Function BuildConnectionDataSet() As String
        Dim licstr As String
        Dim ConnSet As DBAgentConfig

        ' Only the Copy runs under the read lock on s_LockDBAndConfig. Every later edit is made on
        ' the private copy, so the shared dataset is left unchanged.
        Using SPIReaderWriterWait.CreateReadLock(clsSPIComConfig.s_LockDBAndConfig)
            ConnSet = clsSPIComConfig.s_DBConfig.Copy
        End Using
        ' Removes the SourceDatabases row with an empty GUID from the copy, then accepts the
        ' change so it does not appear in the XML.
        Dim ZeroSourceDatabase As DBAgentConfig.SourceDatabasesRow = _
                ConnSet.SourceDatabases.FindByDBGUID(System.Guid.Empty)
        If ZeroSourceDatabase IsNot Nothing Then
            ZeroSourceDatabase.Delete()
            ConnSet.AcceptChanges()
        End If

        ' Trim off site local adapters, zip encrypted cypher code may be too big.
        ConnSet.NetAdapters.Clear()

        ' Only keep the service configs this config connects with.
        Dim KeepServiceConfigIds As List(Of Guid) = (From c In ConnSet.AgentConnections _
                                                     Where c.SourceServiceConfigId = Me.ServiceConfigId _
                                                     Select c.RouteServiceConfigId Distinct).ToList
        ' Kept service configs are the routes and destinations of every connection whose source is
        ' this service config, plus this service config itself. For example, a connection from A
        ' to B routed through C keeps A, B and C.
        Dim DestServiceConfigIds As List(Of Guid) = (From c In ConnSet.AgentConnections _
                                                     Where c.SourceServiceConfigId = Me.ServiceConfigId _
                                                     Select c.DestServiceConfigId Distinct).ToList
        Dim ToDeleteServiceConfigs As List(Of DBAgentConfig.ServiceConfigsRow)
        Dim RSA As System.Security.Cryptography.RSACryptoServiceProvider

        For Each DestId As Guid In DestServiceConfigIds
            If Not KeepServiceConfigIds.Contains(DestId) Then
                KeepServiceConfigIds.Add(DestId)
            End If
        Next
        If Not KeepServiceConfigIds.Contains(ServiceConfigId) Then
            KeepServiceConfigIds.Add(ServiceConfigId)
        End If

        ' Every other ServiceConfigs row is deleted and the change accepted, so those rows are
        ' absent from the XML rather than written as deleted.
        ToDeleteServiceConfigs = (From s As DBAgentConfig.ServiceConfigsRow In ConnSet.ServiceConfigs _
                                  Where Not KeepServiceConfigIds.Contains(s.ServiceConfigId) _
                                  Select s).ToList

        For Each DeleteServiceRow As DBAgentConfig.ServiceConfigsRow In ToDeleteServiceConfigs
            DeleteServiceRow.Delete()
        Next
        ConnSet.AcceptChanges()

        SPIDBLib.SPIAdoNet.ForceAllUTCTimes(ConnSet)

        ' Now let's build the public key
        RSA = New System.Security.Cryptography.RSACryptoServiceProvider
        ' Each call makes a new RSA key pair. The public half goes into the first SourceDatabases
        ' row, so that table must keep at least one row after the deletion above. The private half
        ' signs the XML below, so each export carries a different key.
        ConnSet.SourceDatabases.Item(0).PublicKey = RSA.ToXmlString(False)
        ConnSet.AcceptChanges()

        ' Create the XML.
        Using cWriter As New IO.StringWriter
            ' IgnoreSchema writes only the data rows, with no inline XSD.
            ConnSet.WriteXml(cWriter, System.Data.XmlWriteMode.IgnoreSchema)
            cWriter.Flush()
            licstr = cWriter.GetStringBuilder.ToString
        End Using
        Using clsSPILicense As New SPILicense(cSPI)
            Dim cSigning As New SPICrypto.Signing
            ' SignXmlDocument receives the XML text and the private key in RSA XML form. Its
            ' signed result is the string returned.
            licstr = cSigning.SignXmlDocument(licstr, RSA.ToXmlString(True))
        End Using

        Return licstr


    End Function

End Class
