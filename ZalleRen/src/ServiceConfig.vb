' Holds one computer's service configuration, picked from a shared configuration dataset. It
' exposes that configuration's settings, trace flags and transfer limits as change-notifying
' properties that write straight into the selected ServiceConfigs row. From the AgentConfigs and
' AgentConnections tables it builds listen ports, outbound destination configurations, a named
' pipe connection for the local machine and an exchange configuration, and it creates default rows
' when none fit. A current connection is chosen lazily, first from the listen ports and then from
' the sorted outbound list, and the CurConn properties read through it with service-level
' fallbacks. Most reads and writes of the shared dataset and collections take the owner's
' s_LockDBAndConfig reader-writer lock.
Imports SPIStdBaseLib
Imports SPIStdBaseLib.SPIBase
Imports SPIStdBaseWLib
Imports SPIDBLib.SPIAdoNet
Imports SPIStdEnumLib.MFTEnums
Imports SPILicenseLib
Imports SPILicenseLib.SPICrypto
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.IO
Imports System.Net
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Each instance is tied to one computer name, and its upper-cased form is the key under which the
''' owner keeps the instance in s_ServiceConfigs. Dispose removes the instance under that key. Most
''' setters raise PropertyChanged only when the stored value actually changes; HasScheduler and
''' IncludeStandAloneJobs always raise.
''' </summary>
Public Class ServiceConfig
    Implements INotifyPropertyChanged, IDisposable

    <Flags> Public Enum SourceDatabasesFlags
        None = 0
    End Enum

    ''' <summary>
    ''' Log tag passed to SPIEnter. The constructor rewrites it to include the computer name, so log
    ''' entries from different computers' instances can be told apart.
    ''' </summary>
    Private ModuleName As String = "ServiceConfig"
    ''' <summary>
    ''' Owning configuration object. It supplies the shared dataset s_DBConfig, the
    ''' s_LockDBAndConfig lock, defaults such as DefaultTCPPort, and the switches that change how
    ''' listen ports and destinations are built. It is assigned once, through its backing field, in
    ''' the constructor.
    ''' </summary>
    Friend ReadOnly Property clsSPIComConfig As SPIComConfig

    ''' <summary>
    ''' Cached selected row. Getters test this field rather than the property, so they can report
    ''' defaults without starting a lookup. The property runs the selection again whenever the cache
    ''' is Nothing, Detached or Deleted.
    ''' </summary>
    Friend _ServiceConfigsRow As DBAgentConfig.ServiceConfigsRow
    Friend Property ServiceConfigsRow As DBAgentConfig.ServiceConfigsRow
        Get
            ' Fast path under a read lock: a cached row that is still attached to its table is
            ' returned without running any query.
            Using SPIReaderWriterWait.CreateReadLock(clsSPIComConfig.s_LockDBAndConfig)
                If _ServiceConfigsRow IsNot Nothing AndAlso
                        _ServiceConfigsRow.RowState <> DataRowState.Detached AndAlso
                        _ServiceConfigsRow.RowState <> DataRowState.Deleted Then
                    Return _ServiceConfigsRow
                End If
            End Using

            Dim OverrideRowSelected As Boolean
            ' Selection replaces the cache, so it needs the write lock. The state is tested again
            ' here because another thread may have resolved the row between the release of the
            ' read lock and this acquisition.
            Using SPIReaderWriterWait.CreateWriteLock(clsSPIComConfig.s_LockDBAndConfig)
                If _ServiceConfigsRow Is Nothing OrElse
                        _ServiceConfigsRow.RowState = DataRowState.Detached OrElse
                        _ServiceConfigsRow.RowState = DataRowState.Deleted Then
                    ' Picks among this computer's rows, with names compared upper-cased, ordered
                    ' by DBGUID and then by newest AlterDate. For equal DBGUID values the most
                    ' recently altered row wins. The result is Nothing when the computer has no
                    ' row at all.
                    _ServiceConfigsRow =
                            (From s In clsSPIComConfig.s_DBConfig.ServiceConfigs
                             Where s.ComputerName.ToUpperInvariant = ComputerNameUpper
                             Order By s.DBGUID, s.AlterDate Descending
                             Select s).FirstOrDefault

                    ' A row without a database is kept unless all of its agents are plain
                    ' defaults. An agent counts as customised if it is not TCP, uses a port other
                    ' than 0 or DefaultTCPPort, has a timeout, has an access name other than this
                    ' computer's, or uses any encryption.
                    If _ServiceConfigsRow IsNot Nothing AndAlso
                            _ServiceConfigsRow.DBGUID = Guid.Empty Then
                        ' If the service config has no database and only default agents,
                        ' use the most recently altered service config of this computer that has a database.
                        Dim FoundAgent = (From a In clsSPIComConfig.s_DBConfig.AgentConfigs
                                          Where a.ServiceConfigId = _ServiceConfigsRow.ServiceConfigId AndAlso
                                              (a.BindingType <> SPIStdEnumLib.MFTEnums.BindingTypes.Tcp OrElse
                                                (a.PortNumber <> clsSPIComConfig.DefaultTCPPort AndAlso a.PortNumber <> 0) OrElse
                                                (a.TimeoutSeconds <> 0 OrElse a.AccessName.ToUpperInvariant <> ComputerNameUpper OrElse
                                                 (a.EncryptionType <> SPIStdEnumLib.MFTEnums.EncryptionTypes.None))
                                              )
                                          Select True).FirstOrDefault
                        ' FirstOrDefault over Booleans yields False when no agent matched, so this
                        ' branch also runs for a row that has no agents at all.
                        If Not FoundAgent Then
                            ' Candidate override: this computer's newest row that has a database
                            ' and at least one agent in the default pattern. That pattern is TCP,
                            ' port 0 or DefaultTCPPort, no timeout, an access name equal to the
                            ' computer name, and no encryption. The inner FirstOrDefault returns
                            ' True when such an agent exists.
                            Dim nearScfgRow =
                                    (From s In clsSPIComConfig.s_DBConfig.ServiceConfigs
                                     Where s.ComputerName.ToUpperInvariant = ComputerNameUpper AndAlso
                                            s.DBGUID <> Guid.Empty AndAlso
                                            (From a In clsSPIComConfig.s_DBConfig.AgentConfigs
                                             Where a.ServiceConfigId = s.ServiceConfigId AndAlso
                                                 a.BindingType = SPIStdEnumLib.MFTEnums.BindingTypes.Tcp AndAlso
                                                     (a.PortNumber = clsSPIComConfig.DefaultTCPPort OrElse a.PortNumber = 0) AndAlso
                                                     a.TimeoutSeconds = 0 AndAlso
                                                     a.AccessName.ToUpperInvariant = ComputerNameUpper AndAlso
                                                     a.EncryptionType = SPIStdEnumLib.MFTEnums.EncryptionTypes.None
                                             Select True).FirstOrDefault
                                     Order By s.AlterDate Descending
                                     Select s).FirstOrDefault

                            If nearScfgRow IsNot Nothing Then
                                If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg(String.Format("Using an override ServiceConfigsRow for ServiceConfigId={0}, DBGUID={1}, instead of the local ServiceConfigId={2}, DBGUID={3}", nearScfgRow.ServiceConfigId, nearScfgRow.DBGUID, _ServiceConfigsRow.ServiceConfigId, _ServiceConfigsRow.DBGUID), True, True)
                                ' The cache now holds the override row, so later reads return it
                                ' from the fast path until it becomes detached or deleted.
                                _ServiceConfigsRow = nearScfgRow
                                OverrideRowSelected = True
                            End If
                        End If
                    End If

                    ' The override case has already logged its own message, so the plain selection
                    ' message is written only when no override was chosen.
                    If Not OverrideRowSelected AndAlso cSPI.cSPILog.LogIsActive Then
                        If _ServiceConfigsRow Is Nothing Then
                            cSPI.cSPILog.InsertMsg("ServiceConfigsRow is Nothing", True, True)
                        Else
                            cSPI.cSPILog.InsertMsg(String.Format("Selecting ServiceConfigsRow for ServiceConfigId={0}, DBGUID={1}", _ServiceConfigsRow.ServiceConfigId, _ServiceConfigsRow.DBGUID), True, True)
                        End If
                    End If
                End If
                Return _ServiceConfigsRow
            End Using
        End Get
        Set(value As DBAgentConfig.ServiceConfigsRow)
            ' The setter replaces the cache without checking the row's state. A detached or
            ' deleted row passed in here is swapped out again on the next read.
            Using SPIReaderWriterWait.CreateWriteLock(clsSPIComConfig.s_LockDBAndConfig)
                _ServiceConfigsRow = value
            End Using
        End Set
    End Property

    Private _ConfiguredMachine As Boolean
    ''' <summary>
    ''' Reports True when it was set explicitly or when the row's flags include SetupCom or
    ''' SetupComFilters. The setter changes only the explicit part, so setting False cannot clear a
    ''' True that comes from the flags.
    ''' </summary>
    Public Property ConfiguredMachine As Boolean
        Get
            Return _ConfiguredMachine OrElse (Flags And Server_ServiceConfigsFlags.SetupCom) <> 0 OrElse (Flags And Server_ServiceConfigsFlags.SetupComFilters) <> 0
        End Get
        Set(value As Boolean)
            _ConfiguredMachine = value
        End Set
    End Property

    ''' <summary>
    ''' The find type is stored in the row as a number and cast to the X509FindType enumeration on
    ''' each read.
    ''' </summary>
    Public Property CertFindType As X509Certificates.X509FindType
        Get
            Return CType(ServiceConfigsRow.CertFindType, X509Certificates.X509FindType)
        End Get
        Set(value As X509Certificates.X509FindType)
            If value <> ServiceConfigsRow.CertFindType Then
                ServiceConfigsRow.CertFindType = value
                OnPropertyChanged("CertFindType")
            End If
        End Set
    End Property
    Public Property CertMatchValue As String
        Get
            Return ServiceConfigsRow.CertMatchValue
        End Get
        Set(value As String)
            ' Nothing is normalised to an empty string before the comparison and the store.
            ' Setting Nothing and then an empty string therefore raises the change only once.
            If If(value, "") <> ServiceConfigsRow.CertMatchValue Then
                ServiceConfigsRow.CertMatchValue = If(value, "")
                OnPropertyChanged("CertMatchValue")
            End If
        End Set
    End Property
    ''' <summary>
    ''' The getter returns None while no row has been resolved, but the setter dereferences the row
    ''' directly and so needs a row to exist. A change also raises ConfigFlags and HasScheduler,
    ''' because both are computed from these flags.
    ''' </summary>
    Public Property Flags As Server_ServiceConfigsFlags
        Get
            If _ServiceConfigsRow Is Nothing Then
                Return Server_ServiceConfigsFlags.None
            Else
                Return ServiceConfigsRow.Flags
            End If
        End Get
        Set(value As Server_ServiceConfigsFlags)
            If value <> ServiceConfigsRow.Flags Then
                ServiceConfigsRow.Flags = value
                OnPropertyChanged("Flags")
                OnPropertyChanged("ConfigFlags")
                OnPropertyChanged("HasScheduler")
            End If
        End Set
    End Property
    ' This property guarantees that the value is not an empty GUID
    Public ReadOnly Property ServiceConfigId As Guid
        Get
            If _ServiceConfigsRow Is Nothing Then
                ' A Static local in an instance member keeps one value per instance. An instance
                ' without a row therefore returns the same generated GUID on every call. Once a
                ' row is resolved, the row's own id is returned instead, and it differs from that
                ' GUID.
                Static LocalServiceConfigId As Guid = Guid.NewGuid
                Return LocalServiceConfigId
            Else
                Return ServiceConfigsRow.ServiceConfigId
            End If
        End Get
    End Property
    Public ReadOnly Property ComputerName As String
    ''' <summary>
    ''' Fixed at construction from the row's ComputerName. The upper-cased copy is used for every
    ''' case-insensitive comparison with table values and with the local machine name.
    ''' </summary>
    Public ReadOnly Property ComputerNameUpper As String
    ''' <summary>
    ''' Stays Nothing until InitializeListenPorts runs, and Dispose sets it back to Nothing.
    ''' BuildDestinationConfigs and CreateDefaultAgentConfigs choose their path according to whether
    ''' it is Nothing.
    ''' </summary>
    Public Property ListenPorts As ObservableCollection(Of ConnectionConfig)
    ''' <summary>
    ''' Outbound connection configurations. BuildDestinationConfigsFromAgentConnections fills this
    ''' collection, and it is cleared before each rebuild.
    ''' </summary>
    Public Property DestinationConfigs As New ObservableCollection(Of ConnectionConfig)
    ''' <summary>
    ''' ConnectionConfig for the local named pipe agent. AddNamedPipesConnection creates it once and
    ''' afterwards only re-points it at newly created rows.
    ''' </summary>
    Friend Property m_NamedPipeConfig() As ConnectionConfig
    ''' <summary>
    ''' Destination used for configuration exchange. It is chosen while destinations are built, with
    ''' a fallback to an encrypted destination or to the first destination.
    ''' </summary>
    Public Property DestExchangeConfig() As ConnectionConfig
    ''' <summary>
    ''' Alias of Flags. Reads and writes go through Flags, so the same change notifications and
    ''' defaults apply.
    ''' </summary>
    Public Property ConfigFlags As Server_ServiceConfigsFlags
        Get
            Return Flags
        End Get
        Set(value As Server_ServiceConfigsFlags)
            Flags = value
        End Set
    End Property
    ''' <summary>
    ''' The setter always raises HasScheduler, even when the bit was already in the requested state.
    ''' </summary>
    Public Property HasScheduler As Boolean
        Get
            If _ServiceConfigsRow Is Nothing Then Return False
            Return CBool(ServiceConfigsRow.Flags And Server_ServiceConfigsFlags.IsScheduleService)
        End Get
        Set(value As Boolean)
            If value Then
                ServiceConfigsRow.Flags = ServiceConfigsRow.Flags Or Server_ServiceConfigsFlags.IsScheduleService
            Else
                ServiceConfigsRow.Flags = ServiceConfigsRow.Flags And Not Server_ServiceConfigsFlags.IsScheduleService
            End If
            OnPropertyChanged("HasScheduler")
        End Set
    End Property
    Public Property IncludeStandAloneJobs As Boolean
        Get
            If _ServiceConfigsRow Is Nothing Then Return False
            Return CBool(ServiceConfigsRow.Flags And Server_ServiceConfigsFlags.IncludeStandAloneJobs)
        End Get
        Set(value As Boolean)
            If value Then
                ServiceConfigsRow.Flags = ServiceConfigsRow.Flags Or Server_ServiceConfigsFlags.IncludeStandAloneJobs
            Else
                ServiceConfigsRow.Flags = ServiceConfigsRow.Flags And Not Server_ServiceConfigsFlags.IncludeStandAloneJobs
            End If
            OnPropertyChanged("IncludeStandAloneJobs")
        End Set
    End Property
    Public Property SystemLimitBytesPerMS As Double
        Get
            If _ServiceConfigsRow Is Nothing Then Return 0
            Return ServiceConfigsRow.SystemLimitBytesPerMS
        End Get
        Set(value As Double)
            If value <> ServiceConfigsRow.SystemLimitBytesPerMS Then
                ServiceConfigsRow.SystemLimitBytesPerMS = value
                ' Raises the Mbps name rather than this property's own name, so bindings to the
                ' derived Mbps view refresh. The other limit setters likewise notify their derived
                ' view.
                OnPropertyChanged("SystemLimitMbps")
            End If
        End Set
    End Property
    Public Property DestLimitBytesPerMS As Double
        Get
            If _ServiceConfigsRow Is Nothing Then Return 0
            Return ServiceConfigsRow.DestLimitBytesPerMS
        End Get
        Set(value As Double)
            If value <> ServiceConfigsRow.DestLimitBytesPerMS Then
                ServiceConfigsRow.DestLimitBytesPerMS = value
                OnPropertyChanged("DestLimitMbps")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Stored as a fraction of the network, where 1 means the whole network. A fraction of 1 is
    ''' also reported when no row is resolved.
    ''' </summary>
    Public Property SystemLimitPercentOfNet As Double
        Get
            If _ServiceConfigsRow Is Nothing Then Return 1
            Return ServiceConfigsRow.SystemLimitPercentOfNet
        End Get
        Set(value As Double)
            If value <> ServiceConfigsRow.SystemLimitPercentOfNet Then
                ServiceConfigsRow.SystemLimitPercentOfNet = value
                OnPropertyChanged("SystemLimitPercent")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Bytes per millisecond times 8 gives bits per millisecond, and dividing by 1000 converts that
    ''' to megabits per second. Example: 125000 bytes per ms reads as 1000 Mbps. The setter reverses
    ''' the conversion, so setting 100 Mbps stores 12500 bytes per ms.
    ''' </summary>
    Public Property SystemLimitMbps As Double
        Get
            If _ServiceConfigsRow Is Nothing Then Return 0
            Return ServiceConfigsRow.SystemLimitBytesPerMS * 8 / 1000
        End Get
        Set(value As Double)
            Dim BytesPerMS As Double = value * 1000 / 8
            If BytesPerMS <> ServiceConfigsRow.SystemLimitBytesPerMS Then
                ServiceConfigsRow.SystemLimitBytesPerMS = BytesPerMS
                OnPropertyChanged("SystemLimitMbps")
            End If
        End Set
    End Property
    Public Property DestLimitMbps As Double
        Get
            If _ServiceConfigsRow Is Nothing Then Return 0
            Return ServiceConfigsRow.DestLimitBytesPerMS * 8 / 1000
        End Get
        Set(value As Double)
            Dim BytesPerMS As Double = value * 1000 / 8
            If BytesPerMS <> ServiceConfigsRow.DestLimitBytesPerMS Then
                ServiceConfigsRow.DestLimitBytesPerMS = BytesPerMS
                OnPropertyChanged("DestLimitMbps")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Percent view of SystemLimitPercentOfNet: a stored 0.75 reads as 75, and setting 40 stores
    ''' 0.4. With no row the getter reports 100, which matches the fraction default of 1.
    ''' </summary>
    Public Property SystemLimitPercent As Double
        Get
            If _ServiceConfigsRow Is Nothing Then Return 100
            Return ServiceConfigsRow.SystemLimitPercentOfNet * 100
        End Get
        Set(value As Double)
            Dim PercentOfNet As Double = value / 100
            If PercentOfNet <> ServiceConfigsRow.SystemLimitPercentOfNet Then
                ServiceConfigsRow.SystemLimitPercentOfNet = PercentOfNet
                OnPropertyChanged("SystemLimitPercent")
            End If
        End Set
    End Property
    Public Property MaxFileCopies As Short
        Get
            If _ServiceConfigsRow Is Nothing Then Return 0
            Return ServiceConfigsRow.MaxFileCopies
        End Get
        Set(value As Short)
            If value <> ServiceConfigsRow.MaxFileCopies Then
                ServiceConfigsRow.MaxFileCopies = value
                OnPropertyChanged("MaxFileCopies")
            End If
        End Set
    End Property
    Public Property TimeoutSeconds As Short
        Get
            If _ServiceConfigsRow Is Nothing Then Return 0
            Return ServiceConfigsRow.TimeoutSeconds
        End Get
        Set(value As Short)
            If value <> ServiceConfigsRow.TimeoutSeconds Then
                ServiceConfigsRow.TimeoutSeconds = value
                OnPropertyChanged("TimeoutSeconds")
            End If
        End Set
    End Property
    Public ReadOnly Property MaxFileCopiesDescription As String
        Get
            Return SPI_Msg(6643) & SPI_Msg(6644)
        End Get
    End Property
    Public Property MaxDiskBusy As Short
        Get
            If _ServiceConfigsRow Is Nothing Then Return 0
            Return ServiceConfigsRow.MaxDiskBusy
        End Get
        Set(value As Short)
            If value <> ServiceConfigsRow.MaxDiskBusy Then
                ServiceConfigsRow.MaxDiskBusy = value
                OnPropertyChanged("MaxDiskBusy")
            End If
        End Set
    End Property
    Public ReadOnly Property MaxDiskBusyDescription As String
        Get
            ' The last message is a format string that receives the owner's DefaultMaxDiskBusy
            ' value.
            Return SPI_Msg(6645) + SPI_Msg(6646) + SPI_Msg(6647) + String.Format(SPI_Msg(6943), clsSPIComConfig.DefaultMaxDiskBusy)
        End Get
    End Property

    Public ReadOnly Property SendIPAddresses As String()
        Get
            ' Len treats Nothing as length 0, so a missing value and an empty string both give an
            ' empty array. The split does not trim, so a value of a, b yields "a" and " b".
            If Len(ServiceConfigsRow.SendIPAddress) = 0 Then
                Return New String() {}
            Else
                Return ServiceConfigsRow.SendIPAddress.Split(","c)
            End If
        End Get
    End Property

    Public Property TraceIO As Boolean
        Get
            If _ServiceConfigsRow Is Nothing Then Return False
            Return CBool(ServiceConfigsRow.Flags And Server_ServiceConfigsFlags.TraceIO)
        End Get
        Set(value As Boolean)
            ' Builds the new flag word first and writes it only when a bit actually changed, so a
            ' redundant set raises no notification. The trace setters that follow use the same
            ' pattern.
            Dim NewFlags As Integer = ServiceConfigsRow.Flags
            If value Then
                NewFlags = NewFlags Or Server_ServiceConfigsFlags.TraceIO
            Else
                NewFlags = NewFlags And Not Server_ServiceConfigsFlags.TraceIO
            End If
            If NewFlags <> ServiceConfigsRow.Flags Then
                ServiceConfigsRow.Flags = NewFlags
                OnPropertyChanged("TraceIO")
            End If
        End Set
    End Property
    Public Property TraceStatus As Boolean
        Get
            If _ServiceConfigsRow Is Nothing Then Return False
            Return CBool(ServiceConfigsRow.Flags And Server_ServiceConfigsFlags.TraceStatus)
        End Get
        Set(value As Boolean)
            Dim NewFlags As Integer = ServiceConfigsRow.Flags
            If value Then
                NewFlags = NewFlags Or Server_ServiceConfigsFlags.TraceStatus
            Else
                NewFlags = NewFlags And Not Server_ServiceConfigsFlags.TraceStatus
            End If
            If NewFlags <> ServiceConfigsRow.Flags Then
                ServiceConfigsRow.Flags = NewFlags
                OnPropertyChanged("TraceStatus")
            End If
        End Set
    End Property
    Public Property TraceJournal As Boolean
        Get
            If _ServiceConfigsRow Is Nothing Then Return False
            Return CBool(ServiceConfigsRow.Flags And Server_ServiceConfigsFlags.TraceJournal)
        End Get
        Set(value As Boolean)
            Dim NewFlags As Integer = ServiceConfigsRow.Flags
            If value Then
                NewFlags = NewFlags Or Server_ServiceConfigsFlags.TraceJournal
            Else
                NewFlags = NewFlags And Not Server_ServiceConfigsFlags.TraceJournal
            End If
            If NewFlags <> ServiceConfigsRow.Flags Then
                ServiceConfigsRow.Flags = NewFlags
                OnPropertyChanged("TraceJournal")
            End If
        End Set
    End Property
    Public Property TraceDriver As Boolean
        Get
            If _ServiceConfigsRow Is Nothing Then Return False
            Return CBool(ServiceConfigsRow.Flags And Server_ServiceConfigsFlags.TraceDriver)
        End Get
        Set(value As Boolean)
            Dim NewFlags As Integer = ServiceConfigsRow.Flags
            If value Then
                NewFlags = NewFlags Or Server_ServiceConfigsFlags.TraceDriver
            Else
                NewFlags = NewFlags And Not Server_ServiceConfigsFlags.TraceDriver
            End If
            If NewFlags <> ServiceConfigsRow.Flags Then
                ServiceConfigsRow.Flags = NewFlags
                OnPropertyChanged("TraceDriver")
            End If
        End Set
    End Property
    Public Property TraceClientJob As Boolean
        Get
            If _ServiceConfigsRow Is Nothing Then Return False
            Return CBool(ServiceConfigsRow.Flags And Server_ServiceConfigsFlags.TraceClientJob)
        End Get
        Set(value As Boolean)
            Dim NewFlags As Server_ServiceConfigsFlags = ServiceConfigsRow.Flags
            If value Then
                NewFlags = ServiceConfigsRow.Flags Or Server_ServiceConfigsFlags.TraceClientJob
            Else
                NewFlags = ServiceConfigsRow.Flags And Not Server_ServiceConfigsFlags.TraceClientJob
            End If
            If NewFlags <> ServiceConfigsRow.Flags Then
                ServiceConfigsRow.Flags = NewFlags
                OnPropertyChanged("TraceClientJob")
            End If
        End Set
    End Property
    Public Property TraceTrayApp As Boolean
        Get
            If _ServiceConfigsRow Is Nothing Then Return False
            Return CBool(ServiceConfigsRow.Flags And Server_ServiceConfigsFlags.TraceTrayApp)
        End Get
        Set(value As Boolean)
            Dim NewFlags As Server_ServiceConfigsFlags = ServiceConfigsRow.Flags
            If value Then
                NewFlags = ServiceConfigsRow.Flags Or Server_ServiceConfigsFlags.TraceTrayApp
            Else
                NewFlags = ServiceConfigsRow.Flags And Not Server_ServiceConfigsFlags.TraceTrayApp
            End If
            If NewFlags <> ServiceConfigsRow.Flags Then
                ServiceConfigsRow.Flags = NewFlags
                OnPropertyChanged("TraceTrayApp")
            End If
        End Set
    End Property
    Public Property TraceClientIO As Boolean
        Get
            If _ServiceConfigsRow Is Nothing Then Return False
            Return CBool(ServiceConfigsRow.Flags And Server_ServiceConfigsFlags.TraceClientIO)
        End Get
        Set(value As Boolean)
            Dim NewFlags As Server_ServiceConfigsFlags = ServiceConfigsRow.Flags
            If value Then
                NewFlags = ServiceConfigsRow.Flags Or Server_ServiceConfigsFlags.TraceClientIO
            Else
                NewFlags = ServiceConfigsRow.Flags And Not Server_ServiceConfigsFlags.TraceClientIO
            End If
            If NewFlags <> ServiceConfigsRow.Flags Then
                ServiceConfigsRow.Flags = NewFlags
                OnPropertyChanged("TraceClientIO")
            End If
        End Set
    End Property
    Public Property TraceClientJournal As Boolean
        Get
            If _ServiceConfigsRow Is Nothing Then Return False
            Return CBool(ServiceConfigsRow.Flags And Server_ServiceConfigsFlags.TraceClientJournal)
        End Get
        Set(value As Boolean)
            Dim NewFlags As Server_ServiceConfigsFlags = ServiceConfigsRow.Flags
            If value Then
                NewFlags = ServiceConfigsRow.Flags Or Server_ServiceConfigsFlags.TraceClientJournal
            Else
                NewFlags = ServiceConfigsRow.Flags And Not Server_ServiceConfigsFlags.TraceClientJournal
            End If
            If NewFlags <> ServiceConfigsRow.Flags Then
                ServiceConfigsRow.Flags = NewFlags
                OnPropertyChanged("TraceClientJournal")
            End If
        End Set
    End Property
    Public Property TraceClientWrap As Boolean
        Get
            If _ServiceConfigsRow Is Nothing Then Return False
            Return CBool(ServiceConfigsRow.Flags And Server_ServiceConfigsFlags.TraceClientWrap)
        End Get
        Set(value As Boolean)
            Dim NewFlags As Server_ServiceConfigsFlags = ServiceConfigsRow.Flags
            If value Then
                NewFlags = ServiceConfigsRow.Flags Or Server_ServiceConfigsFlags.TraceClientWrap
            Else
                NewFlags = ServiceConfigsRow.Flags And Not Server_ServiceConfigsFlags.TraceClientWrap
            End If
            If NewFlags <> ServiceConfigsRow.Flags Then
                ServiceConfigsRow.Flags = NewFlags
                OnPropertyChanged("TraceClientWrap")
            End If
        End Set
    End Property

    Public Property TraceWrap As Boolean
        Get
            If _ServiceConfigsRow Is Nothing Then Return False
            Return CBool(ServiceConfigsRow.Flags And Server_ServiceConfigsFlags.TraceWrap)
        End Get
        Set(value As Boolean)
            Dim NewFlags As Server_ServiceConfigsFlags = ServiceConfigsRow.Flags
            If value Then
                ' Turning TraceWrap on or off also switches TraceWrapStatus and TraceWrapJournal
                ' with it. The getter, however, reports only the TraceWrap bit.
                NewFlags = ServiceConfigsRow.Flags Or Server_ServiceConfigsFlags.TraceWrap Or Server_ServiceConfigsFlags.TraceWrapStatus Or Server_ServiceConfigsFlags.TraceWrapJournal
            Else
                NewFlags = ServiceConfigsRow.Flags And Not (Server_ServiceConfigsFlags.TraceWrap Or Server_ServiceConfigsFlags.TraceWrapStatus Or Server_ServiceConfigsFlags.TraceWrapJournal)
            End If
            If NewFlags <> ServiceConfigsRow.Flags Then
                ServiceConfigsRow.Flags = NewFlags
                OnPropertyChanged("TraceWrap")
            End If
        End Set
    End Property
    Public Property DiscoverOtherServices As Boolean
        Get
            ' Reads through ConfigFlags and therefore Flags, which yields None without a row. The
            ' property is therefore False until a row is resolved.
            Return CBool(ConfigFlags And Server_ServiceConfigsFlags.DiscoverOtherServices)
        End Get
        Set(value As Boolean)
            Dim NewFlags As Integer = ServiceConfigsRow.Flags
            If value Then
                NewFlags = NewFlags Or Server_ServiceConfigsFlags.DiscoverOtherServices
            Else
                NewFlags = NewFlags And Not Server_ServiceConfigsFlags.DiscoverOtherServices
            End If
            If NewFlags <> ServiceConfigsRow.Flags Then
                ServiceConfigsRow.Flags = NewFlags
                OnPropertyChanged("DiscoverOtherServices")
            End If
        End Set
    End Property
    Public Function BaseAddresses(ServiceName As String, Optional AddLocalHost As Boolean = False) As Uri()
        Dim dictBaseAddresses As New Dictionary(Of String, Uri)(256, StringComparer.OrdinalIgnoreCase)
        If AddLocalHost Then
            Dim uriLocalHost As String = ("http://localhost:8000/" & ServiceName & "/").ToUpperInvariant
            If Not dictBaseAddresses.ContainsKey(uriLocalHost) Then
                dictBaseAddresses.Add(uriLocalHost, New Uri("http://localhost:8000/" & ServiceName & "/"))
            End If
        End If
        Return dictBaseAddresses.Values.ToArray
    End Function

    Public Property TracePath As String
        Get
            If _ServiceConfigsRow Is Nothing Then Return ""
            Return ServiceConfigsRow.TracePath
        End Get
        Set(value As String)
            ' VB string comparison treats Nothing and an empty string as equal, so switching
            ' between the two raises no change and stores nothing.
            If value <> ServiceConfigsRow.TracePath Then
                ServiceConfigsRow.TracePath = value
                OnPropertyChanged("TracePath")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Stores the row through the property setter and marks persisted rows of other computers as
    ''' configured. It then loads the outbound list and logs the ToString dump. Any exception is
    ''' reported through SPI_ErrAttach and rethrown, and SPIExit in Finally pairs with the SPIEnter
    ''' call.
    ''' </summary>
    Friend Sub New(ByVal ServiceConfigsRow As DBAgentConfig.ServiceConfigsRow, clsSPIComConfig As SPIComConfig)
        Dim FuncEnter As Integer
        Try
            _ComputerName = ServiceConfigsRow.ComputerName

            ' The module tag is switched to include the computer name before SPIEnter, so the
            ' entry and exit log lines both carry it.
            ModuleName = $"ServiceConfig[{ComputerName}]"
            FuncEnter = cSPI.SPIEnter(ModuleName & ".New")

            Me._clsSPIComConfig = clsSPIComConfig

            _ComputerNameUpper = _ComputerName.ToUpperInvariant
            If ServiceConfigsRow IsNot Nothing Then
                Me.ServiceConfigsRow = ServiceConfigsRow
                ' A row in Added state exists only in memory, so it does not mark the machine as
                ' configured. Only rows already in the table that belong to a computer other than
                ' the local machine do.
                If ServiceConfigsRow.RowState <> DataRowState.Added AndAlso
                        ServiceConfigsRow.ComputerName.ToUpperInvariant <> MachineName.LocalMachine.ComputerNameUpper Then
                    ConfiguredMachine = True
                End If
            End If

            ' DestinationConfigs and DestExchangeConfig are still empty at this point, so the
            ' outbound list starts empty. For the local machine this call also creates the named
            ' pipe configuration.
            LoadOutboundConnections()

            If cSPI.cSPILog.LogIsActive Then
                cSPI.cSPILog.InsertMsg("New: " & ToString(), True, True)
            End If
        Catch Excep As Exception
            cSPI.SPI_ErrAttach(0, "", False, -1, False, , , Excep, "")
            Throw
        Finally
            cSPI.SPIExit(FuncEnter)
        End Try
    End Sub

    ' In the configuration schema, more than one source database is supported.
    Public ReadOnly Property SourceDBName As String
        Get
            ' Returns the Description of the source database whose DBGUID matches the resolved
            ' row. FirstOrDefault gives Nothing when no source database matches. An empty string
            ' is returned only when no row is resolved.
            Using SPIReaderWriterWait.CreateReadLock(clsSPIComConfig.s_LockDBAndConfig)
                If _ServiceConfigsRow Is Nothing Then
                    Return ""
                Else
                    Return (From d In clsSPIComConfig.s_DBConfig.SourceDatabases
                            Where d.DBGUID = ServiceConfigsRow.DBGUID
                            Select d.Description).FirstOrDefault
                End If
            End Using
        End Get
    End Property

    ''' <summary>
    ''' Handlers run synchronously on the caller's thread before the setter that raised the event
    ''' returns.
    ''' </summary>
    Private Sub OnPropertyChanged(name As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(name))
    End Sub
    Public Event PropertyChanged(Sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
    Public Overrides Function ToString() As String
        ' The dump is built under a read lock, so the row and collections are not rebuilt part-way
        ' through. With no resolved row it returns a one-line message. Otherwise it lists the row
        ' fields, each listen port, the exchange configuration and every destination on separate
        ' lines.
        Using SPIReaderWriterWait.CreateReadLock(clsSPIComConfig.s_LockDBAndConfig)
            Dim sb As StringBuilder
            If _ServiceConfigsRow Is Nothing Then
                Return "ServiceConfig ServiceConfigsRow Is Nothing. "
            Else
                sb = New StringBuilder(1024)
            End If
            sb.AppendFormat("ServiceConfig ComputerName={0}", ServiceConfigsRow.ComputerName)
            sb.AppendFormat(", ConfigFlags={0}", ConfigFlags)
            ' The operating system name comes from the stored version numbers and from whether the
            ' SCFG_FLAG_CLOUD bit is set.
            sb.AppendFormat(", Version={0}.{1} {2}", ServiceConfigsRow.VersionMajor, ServiceConfigsRow.VersionMinor,
                              cSPI.GetOperatingSystemName(ServiceConfigsRow.VersionMajor, ServiceConfigsRow.VersionMinor, (ConfigFlags And Server_ServiceConfigsFlags.SCFG_FLAG_CLOUD) <> 0))
            sb.Append(Environment.NewLine)
            sb.AppendFormat("    ConfigPath={0}", clsSPIComConfig.ConfigPath)

            sb.AppendFormat(", MaxDiskBusy={0:n0}%", ServiceConfigsRow.MaxDiskBusy)
            sb.AppendFormat(", MaxFileCopies={0:n0}", ServiceConfigsRow.MaxFileCopies)
            sb.AppendFormat(", TimeoutSeconds={0:n0}", ServiceConfigsRow.TimeoutSeconds)
            sb.Append(Environment.NewLine)
            sb.AppendFormat("    ServiceConfigId={0}", ServiceConfigsRow.ServiceConfigId.ToString)
            sb.AppendFormat(", SystemLimitPercent={0:n0}", SystemLimitPercent)
            sb.AppendFormat(", ConfiguredMachine={0}", ConfiguredMachine)
            sb.Append(Environment.NewLine)
            sb.AppendFormat("    DestLimitMbps={0:n1}", DestLimitMbps)
            sb.AppendFormat(", SystemLimitMbps={0:n1}", SystemLimitMbps)
            sb.AppendFormat(", DestLimitBytesPerMS={0:n0}", DestLimitBytesPerMS)
            sb.AppendFormat(", SystemLimitBytesPerMS={0:n0}", SystemLimitBytesPerMS)
            sb.Append(Environment.NewLine)
            sb.AppendFormat("    DBGUID={0}", ServiceConfigsRow.DBGUID.ToString)
            sb.AppendFormat(", TracePath={0}", ServiceConfigsRow.TracePath)
            sb.AppendFormat(", AlterDate={0}", ServiceConfigsRow.AlterDate)
            sb.AppendFormat(", AlterUser={0}", ServiceConfigsRow.AlterUser)
            If ListenPorts IsNot Nothing Then
                sb.Append(Environment.NewLine)
                sb.Append("ListenPorts:")
                For Each LP In ListenPorts
                    sb.Append(Environment.NewLine)
                    sb.Append(LP.ToString())
                    sb.Append(Environment.NewLine)
                Next
            End If
            If DestExchangeConfig IsNot Nothing Then
                sb.Append(Environment.NewLine)
                sb.Append(Environment.NewLine)
                sb.Append("DestExchangeConfig: ")
                sb.Append(DestExchangeConfig.ToString)
            End If
            If DestinationConfigs IsNot Nothing AndAlso DestinationConfigs.Count > 0 Then
                sb.Append(Environment.NewLine)
                sb.Append(Environment.NewLine)
                sb.Append("DestinationConfigs:")
                For Each DcfgR In DestinationConfigs
                    sb.Append(Environment.NewLine)
                    sb.Append(DcfgR.ToString())
                    sb.Append(Environment.NewLine)
                Next
            End If
            Return sb.ToString
        End Using
    End Function

    Friend Sub InitializeListenPorts()
        Dim FuncEnter As Integer
        Try
            FuncEnter = cSPI.SPIEnter(ModuleName & ".InitializeListenPorts")

            ' The whole rebuild runs under the write lock, so readers never see a half-filled
            ' ListenPorts. The current connection is cleared first and chosen again at the end by
            ' LoadCurrentConnectionConfig.
            Using SPIReaderWriterWait.CreateWriteLock(clsSPIComConfig.s_LockDBAndConfig)
                If ListenPorts Is Nothing Then
                    ListenPorts = New ObservableCollection(Of ConnectionConfig)
                Else
                    ListenPorts.Clear()
                End If

                CurrentConnectionConfig = Nothing

                ' The named pipe configuration is added first, so it becomes ListenPorts(0) and
                ' therefore the default current connection. The local configuration utility leaves
                ' it out.
                AddNamedPipesConnection()
                If m_NamedPipeConfig IsNot Nothing AndAlso Not clsSPIComConfig.ForLocalConfigUtility Then
                    ListenPorts.Add(m_NamedPipeConfig)
                End If

                Dim dbR As DBAgentConfig.SourceDatabasesRow = clsSPIComConfig.s_DBConfig.SourceDatabases.FindByDBGUID(ServiceConfigsRow.DBGUID)

                ' Only the first agent of each binding type, port number and encryption type is used,
                ' ordered by BindingType, PortNumber, EncryptionType.
                Dim agentLIRows =
                    (From a In clsSPIComConfig.s_DBConfig.AgentConfigs
                     Where a.ServiceConfigId = ServiceConfigsRow.ServiceConfigId AndAlso
                         a.BindingType <> SPIStdEnumLib.MFTEnums.BindingTypes.NamedPipes
                     Order By a.BindingType, a.PortNumber, a.EncryptionType
                     Select a).
                    ToList

                ' Defaults are created only when this service has no non-pipe agents, the owner
                ' allows default local connections, and the client does not create the connection.
                ' The list is then queried again to pick up the new rows.
                If agentLIRows.Count = 0 AndAlso
                        clsSPIComConfig.AllowDefaultLocalConnections AndAlso
                        (Flags And Server_ServiceConfigsFlags.ClientCreatesConnection) = 0 Then
                    ' Create DB objects to match existing clsSPIComConfig properties
                    CreateDefaultAgentConfigs(ComputerName, AgentConfig_Flags.RunService, BindingTypes.Tcp, EncryptionTypes.None)

                    ' Unlike the first query, this one has no ordering. The loop's duplicate check
                    ' compares each row only with the last row it kept.
                    agentLIRows =
                        (From a In clsSPIComConfig.s_DBConfig.AgentConfigs
                         Where a.ServiceConfigId = ServiceConfigsRow.ServiceConfigId AndAlso
                             a.BindingType <> SPIStdEnumLib.MFTEnums.BindingTypes.NamedPipes
                         Select a).
                        ToList
                End If

                ' Hold the key of the last row that was added. A row is skipped only when all
                ' three parts of its key match that row.
                Dim bindingType As BindingTypes = 0
                Dim portNumber As Integer
                Dim encryptionType As Integer

                For Each agentLIRow As DBAgentConfig.AgentConfigsRow In agentLIRows
                    With agentLIRow
                        If CType(.BindingType, BindingTypes) <> BindingTypes.NamedPipes Then
                            ' A port of 0 and an encryption of 0 mean "use the default", so both
                            ' are resolved before the comparison. Rows with port 0 and with
                            ' DefaultTCPPort that are otherwise equal therefore count as
                            ' duplicates when they are adjacent.
                            Dim EffectivePort As Integer = .PortNumber
                            If EffectivePort = 0 Then EffectivePort = clsSPIComConfig.DefaultTCPPort
                            Dim EffectiveEncryption As Integer = 0
                            EffectiveEncryption = .EncryptionType
                            If EffectiveEncryption = 0 Then EffectiveEncryption = CType(ConnectionConfig.DefaultEncryptionType, Integer)

                            ' Example: the sorted rows (Tcp, port 0, encryption E), (Tcp,
                            ' DefaultTCPPort, E) and (Tcp, DefaultTCPPort + 1, E) give two listen
                            ' ports, because the second row resolves to the same key as the first.
                            If Not .BindingType = bindingType OrElse Not EffectivePort = portNumber OrElse Not EffectiveEncryption = encryptionType Then
                                bindingType = CType(.BindingType, BindingTypes)
                                portNumber = EffectivePort
                                encryptionType = EffectiveEncryption

                                Dim clsCC As New ConnectionConfig(Me, agentLIRow)

                                ListenPorts.Add(clsCC)
                            End If
                        End If
                    End With
                Next

                LoadCurrentConnectionConfig()
            End Using
        Catch Excep As Exception
            cSPI.SPI_ErrAttach(0, "", False, -1, False, , , Excep, "")
            Throw
        Finally
            cSPI.SPIExit(FuncEnter)
        End Try
    End Sub

    ''' <summary>
    ''' Makes bindings re-read every value named here. It then cascades to each listen port, each
    ''' destination and every adapter known to the owner, walking those collections under a read
    ''' lock.
    ''' </summary>
    Public Sub AllPropertiesChanged()
        OnPropertyChanged("TraceIO")
        OnPropertyChanged("TraceStatus")
        OnPropertyChanged("TraceJournal")
        OnPropertyChanged("TraceDriver")
        OnPropertyChanged("DiscoverOtherServices")
        OnPropertyChanged("TracePath")
        OnPropertyChanged("SystemLimitMbps")
        OnPropertyChanged("SystemLimitPercent")
        OnPropertyChanged("MaxFileCopies")
        OnPropertyChanged("TimeoutSeconds")
        OnPropertyChanged("MaxDiskBusy")
        OnPropertyChanged("TraceClientJob")
        OnPropertyChanged("TraceClientJournal")
        OnPropertyChanged("TraceClientWrap")
        OnPropertyChanged("TraceClientIO")

        Using SPIReaderWriterWait.CreateReadLock(clsSPIComConfig.s_LockDBAndConfig)
            ' ListenPorts stays Nothing on a computer that does not listen here, and after Dispose.
            If ListenPorts IsNot Nothing Then
                For Each ListenConfig In ListenPorts
                    ListenConfig.AllPropertiesChanged()
                Next
            End If
            For Each destConfig In DestinationConfigs
                destConfig.AllPropertiesChanged()
            Next
            For Each AdapterConfig In clsSPIComConfig.AllAdapters
                AdapterConfig.AllPropertiesChanged()
            Next
        End Using
    End Sub

    Friend Sub BuildDestinationConfigs(Optional CreateDefault As Boolean = True)
        Dim FuncEnter As Integer
        Dim ExceptionThrown As Boolean = False
        Try
            FuncEnter = cSPI.SPIEnter(ModuleName & ".BuildDestinationConfigs CreateDefault=" & CreateDefault)
            ' For this server program, a machine whose client creates the connection and which
            ' has no listen ports gets no outbound connections. The method leaves before
            ' taking the lock, and clears CreateDefault so the Finally block adds no defaults.
            If cSPI.ProductCategory = ProductCategories.ConnectUltra AndAlso
                    cSPI.SPIProgramId = SPIProgramIds.ConnectUltra_server AndAlso
                    (Flags And Server_ServiceConfigsFlags.ClientCreatesConnection) <> 0 AndAlso
                    ListenPorts Is Nothing Then
                If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg("No outbound connection will be created for a machine configured with ClientCreatesConnection. ", True, True)
                CreateDefault = False
                Return
            End If

            ' Under the write lock the method takes one of two paths. A computer that listens, and
            ' whose client does not create the connection, only has its listen ports rebuilt. Any
            ' other computer has its destinations rebuilt from agent connections.
            Using SPIReaderWriterWait.CreateWriteLock(clsSPIComConfig.s_LockDBAndConfig)

                ' Clearing CreateDefault here keeps the Finally block from adding default agents
                ' for a computer that listens.
                If (Flags And Server_ServiceConfigsFlags.ClientCreatesConnection) = 0 AndAlso ListenPorts IsNot Nothing Then
                    CreateDefault = False

                    InitializeListenPorts()

                    Return

                Else
                    ' For the local machine, defaults are suppressed when the owner disallows
                    ' default local connections or when the client creates the connection. For
                    ' remote computers the caller's choice stands.
                    If ComputerNameUpper = MachineName.LocalMachine.ComputerNameUpper Then
                        If Not clsSPIComConfig.AllowDefaultLocalConnections OrElse (Flags And Server_ServiceConfigsFlags.ClientCreatesConnection) <> 0 Then
                            CreateDefault = False
                        End If
                    End If

                    DestinationConfigs.Clear()

                    CurrentConnectionConfig = Nothing

                    ' Refreshes the named pipe configuration only if one was created earlier.
                    ' AddNamedPipesConnection returns at once for other computers.
                    If m_NamedPipeConfig IsNot Nothing Then AddNamedPipesConnection()

                    ' Outside a client program the cached row is dropped and the property is read
                    ' again. That read reruns the selection, including any override, against the
                    ' current table contents; the local variable exists only to trigger it.
                    If Not clsSPIComConfig.m_ForClientProgram Then
                        Me._ServiceConfigsRow = Nothing
                        Dim scfgR As DBAgentConfig.ServiceConfigsRow = ServiceConfigsRow
                    End If
                    ' With no row for this computer nothing below can be built, so the method
                    ' throws. The Catch block marks the exception, so the Finally block adds no
                    ' defaults.
                    If Me.ServiceConfigsRow Is Nothing Then
                        Throw New ApplicationException(String.Format(("No service configuration found for {0}"), ComputerName))
                    End If

                    BuildDestinationConfigsFromAgentConnections()
                End If
            End Using
        Catch Excep As Exception
            SPI_AssertErrAttach(Excep, "", "")
            ExceptionThrown = True
            Throw
        Finally
            ' Defaults are added when there are no destinations or only named pipe ones.
            ' CreateDefaultAgentConfigs may call back into BuildDestinationConfigs, but always
            ' with CreateDefault False, so the callback cannot reach this block again.
            If CreateDefault AndAlso Not ExceptionThrown Then
                ' Make sure that the service configuration has defaults for the ConfigForm
                If DestinationConfigs.Count = 0 OrElse
                        Not (From d In DestinationConfigs
                             Where d.BindingType <> BindingTypes.NamedPipes
                             Select True).FirstOrDefault Then
                    ' This function uses its own locking
                    CreateDefaultAgentConfigs(ComputerName, AgentConfig_Flags.RunService, BindingTypes.Tcp, EncryptionTypes.None)
                End If
            End If
            cSPI.SPIExit(FuncEnter)
        End Try
    End Sub
    ''' <summary>
    ''' Builds DestinationConfigs in two passes. The first uses the local machine's existing
    ''' connections to this computer's agents. The second uses this computer's agents that have no
    ''' such connection, creating a connection row for each one it adds. It then makes sure an
    ''' exchange configuration is chosen when any destination exists.
    ''' </summary>
    Private Sub BuildDestinationConfigsFromAgentConnections()
        ' For any source database, only one AgentConfig for each BindingType, PortNumber and EncryptionType
        ' combination is used.
        Dim FuncEnter As Integer
        Try
            FuncEnter = cSPI.SPIEnter(ModuleName & ".BuildDestinationConfigsFromAgentConnections")
            ' The exchange configuration is reset, so it is chosen afresh from the destinations
            ' built below.
            DestExchangeConfig = Nothing

            AddNamedPipesConnection()

            ' Every service configuration of the local machine is accepted as a source, and every
            ' one of this computer's as a destination. Older rows of either computer therefore
            ' still take part.
            Dim LocalServiceConfigIds =
                (From s In clsSPIComConfig.s_DBConfig.ServiceConfigs
                 Where s.ComputerName.ToUpperInvariant = MachineName.LocalMachine.ComputerNameUpper
                 Order By s.AlterDate Descending
                 Select s.ServiceConfigId).
                Distinct.ToList
            Dim DestServiceConfigIds =
                (From s In clsSPIComConfig.s_DBConfig.ServiceConfigs
                 Where s.ComputerName.ToUpperInvariant = ComputerNameUpper
                 Order By s.ComputerName, s.AlterDate Descending
                 Select s.ServiceConfigId).
                Distinct.ToList

            ' Pairs this computer's agents with the connections that reach them from the local
            ' machine. The ordering puts lower Priority first, and among otherwise equal keys the
            ' most recent connection is seen first.
            Dim DestAgentConfigs =
                (From a In clsSPIComConfig.s_DBConfig.AgentConfigs
                 Join AC In clsSPIComConfig.s_DBConfig.AgentConnections On a.AgentConfigId Equals AC.RouteAgentConfigId
                 Where (LocalServiceConfigIds.Contains(AC.SourceServiceConfigId) AndAlso DestServiceConfigIds.Contains(a.ServiceConfigId))
                 Order By AC.Priority, a.BindingType, a.EncryptionType, AC.AlterDate Descending
                 Select New With {Key a, Key AC}).ToList
            If cSPI.cSPILog.LogIsActive Then
                cSPI.cSPILog.InsertMsg($"From AgentConnections: LocalServiceConfigIds.Count={LocalServiceConfigIds.Count:n0}, DestServiceConfigIds.Count={DestServiceConfigIds.Count:n0}, DestAgentConfigs.Count={DestAgentConfigs.Count:n0}", True, True)
            End If

            For Each DAC In DestAgentConfigs
                ' Find the first DestinationConfig that matches the BindingType, port number, and encryption type for this DestinationConfig.
                Dim PortNumber As Integer = DAC.a.PortNumber
                If PortNumber = 0 Then PortNumber = clsSPIComConfig.DefaultTCPPort
                Dim EncryptionType As Integer = DAC.a.EncryptionType
                If EncryptionType = 0 Then EncryptionType = ConnectionConfig.DefaultEncryptionType
                ' Example: connections to two Tcp agents with ports 0 and DefaultTCPPort and the
                ' same encryption resolve to the same key. Only the one met first in priority
                ' order becomes a destination.
                Dim DestinationExists = (From d In DestinationConfigs
                                         Where d.BindingType = CType(DAC.a.BindingType, BindingTypes) AndAlso
                                             d.EncryptionTypeResolved = CType(EncryptionType, EncryptionTypes) AndAlso
                                             d.PortResolved = PortNumber
                                         Select True).FirstOrDefault

                If Not DestinationExists Then
                    ' A key that equals the current exchange configuration's key is skipped as
                    ' well.
                    If DestExchangeConfig Is Nothing OrElse
                            DestExchangeConfig.BindingType <> CType(DAC.a.BindingType, BindingTypes) OrElse
                            DestExchangeConfig.EncryptionTypeResolved <> CType(EncryptionType, EncryptionTypes) OrElse
                            DestExchangeConfig.PortResolved <> PortNumber Then
                        If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg("Adding ConnectionConfig from AgentConnection reference.", True, True)
                        Dim NewCC = New ConnectionConfig(Me, DAC.a, DAC.AC)
                        If Not clsSPIComConfig.ForLocalConfigUtility Then
                            ' The first destination enabled for configuration becomes the exchange
                            ' configuration, but any named pipe destination replaces it when met.
                            ' The local configuration utility never sets the exchange
                            ' configuration here.
                            If (NewCC.EnableUseForConfiguration AndAlso DestExchangeConfig Is Nothing) OrElse
                                    (NewCC.BindingType = BindingTypes.NamedPipes) Then DestExchangeConfig = NewCC
                        End If
                        DestinationConfigs.Add(NewCC)
                    End If
                End If
            Next

            ' The second pass covers agents the first pass could not see, and it is skipped for
            ' the local configuration utility. The left join with DefaultIfEmpty keeps an agent
            ' only when none of its connections starts from a local service configuration.
            If Not clsSPIComConfig.ForLocalConfigUtility Then
                ' Agent configurations of the destination computer that have no connection from the local computer.
                Dim DestAgentCfgs As List(Of DBAgentConfig.AgentConfigsRow) =
                    (From dc In clsSPIComConfig.s_DBConfig.AgentConfigs
                     From AC In (From x In clsSPIComConfig.s_DBConfig.AgentConnections
                                 Where x.RouteAgentConfigId = dc.AgentConfigId AndAlso
                                     LocalServiceConfigIds.Contains(x.SourceServiceConfigId)).DefaultIfEmpty
                     Where AC Is Nothing AndAlso
                         DestServiceConfigIds.Contains(dc.ServiceConfigId)
                     Select dc
                         ).ToList

                Dim ServiceConfigLocal As ServiceConfig
                ' Connections created below need a local source id. That is this instance when it
                ' is the local machine; otherwise it is the local machine's ServiceConfig, found
                ' or created by the owner with TCP defaults.
                If ComputerNameUpper = MachineName.LocalMachine.ComputerNameUpper Then
                    ServiceConfigLocal = Me
                Else
                    ServiceConfigLocal = clsSPIComConfig.FindOrCreateServiceConfig(MachineName.LocalMachine.ComputerName, "", AgentConfig_Flags.RunService, BindingTypes.Tcp, EncryptionTypes.None, 0, 0)
                End If

                Dim ServiceConfigIdLocal As Guid = ServiceConfigLocal.ServiceConfigId
                ' When several such agents exist, those flagged IsScheduleService are skipped. A
                ' lone agent is used whatever its flags.
                For Each DestAgentCfg In DestAgentCfgs

                    ' Find the first DestinationConfig that matches the BindingType, port number, and encryption type for this DestinationConfig.
                    If DestAgentCfgs.Count <= 1 OrElse (DestAgentCfg.Flags And AgentConfig_Flags.IsScheduleService) = 0 Then
                        Dim PortNumber As Integer = DestAgentCfg.PortNumber
                        If PortNumber = 0 Then PortNumber = clsSPIComConfig.DefaultTCPPort
                        Dim EncryptionType As Integer = DestAgentCfg.EncryptionType
                        If EncryptionType = 0 Then EncryptionType = ConnectionConfig.DefaultEncryptionType
                        Dim DestinationExists = (From d In DestinationConfigs
                                                 Where d.BindingType = CType(DestAgentCfg.BindingType, BindingTypes) AndAlso
                                                    d.EncryptionTypeResolved = CType(EncryptionType, EncryptionTypes) AndAlso
                                                    d.PortResolved = PortNumber
                                                 Select True).FirstOrDefault

                        If Not DestinationExists Then
                            If DestExchangeConfig Is Nothing OrElse
                                  DestExchangeConfig.BindingType <> CType(DestAgentCfg.BindingType, BindingTypes) OrElse
                                      DestExchangeConfig.EncryptionTypeResolved <> CType(EncryptionType, EncryptionTypes) OrElse
                                      DestExchangeConfig.PortResolved <> PortNumber Then
                                ' Create New AgentConnectionsRow so that the new ConnectionConfig is loaded with an AgentConnection.AccessName
                                Dim NewACR As DBAgentConfig.AgentConnectionsRow = clsSPIComConfig.s_DBConfig.AgentConnections.NewAgentConnectionsRow
                                With NewACR

                                    .AccessName = DestAgentCfg.AccessName
                                    .AlterDate = DBDateZero
                                    .BestBytesPerMS = 0
                                    .Compression = 0
                                    .ConnectionId = Guid.NewGuid
                                    .DestServiceConfigId = ServiceConfigsRow.ServiceConfigId
                                    .Flags = 1
                                    .Latency = 0
                                    .LimitBytesPerMS = 0
                                    .LimitPercentOfNet = 1
                                    .PerformanceTestDate = DBDateZero
                                    .Priority = 100
                                    .RouteAgentConfigId = DestAgentCfg.AgentConfigId
                                    .RouteServiceConfigId = ServiceConfigsRow.ServiceConfigId
                                    .SendIPAddress = ""
                                    .SourceServiceConfigId = ServiceConfigIdLocal
                                    .TimeoutSeconds = 0
                                    ' The new connection row is accepted at once, so it counts as
                                    ' unchanged data. It has DBDateZero dates, priority 100, flag
                                    ' value 1, and this computer as both its route and its
                                    ' destination.
                                    clsSPIComConfig.s_DBConfig.AgentConnections.AddAgentConnectionsRow(NewACR)
                                    clsSPIComConfig.s_DBConfig.AgentConnections.AcceptChanges()
                                    If cSPI.cSPILog.LogIsActive Then
                                        cSPI.cSPILog.InsertMsg(String.Format("Created default AgentConnectionsRow from {0} to AccessName={1}, EncryptionType={2}", MachineName.LocalMachine.ComputerName, .AccessName, CType(DestAgentCfg.EncryptionType, EncryptionTypes)), True, True)
                                    End If
                                End With
                                Dim NewCC As New ConnectionConfig(Me, DestAgentCfg, NewACR)

                                If Not clsSPIComConfig.ForLocalConfigUtility Then
                                    If (NewCC.EnableUseForConfiguration AndAlso DestExchangeConfig Is Nothing) OrElse
                                            (NewCC.BindingType = BindingTypes.NamedPipes) Then DestExchangeConfig = NewCC
                                End If
                                DestinationConfigs.Add(NewCC)
                            End If
                        End If
                    End If
                Next
            End If

            ' Fallback when no destination was marked for configuration: the first destination
            ' whose raw EncryptionType is Encrypt, or else the first destination. Encryption
            ' values of 0 are not resolved here, unlike in the matching above.
            If Not clsSPIComConfig.ForLocalConfigUtility AndAlso DestExchangeConfig Is Nothing AndAlso DestinationConfigs.Count > 0 Then
                DestExchangeConfig =
                    (From c In DestinationConfigs
                     Where c.EncryptionType = EncryptionTypes.Encrypt
                     Select c).FirstOrDefault
                If DestExchangeConfig Is Nothing Then DestExchangeConfig = DestinationConfigs.Item(0)
            End If
        Catch Excep As Exception
            SPI_AssertErrAttach(Excep, "", "")
            Throw
        Finally
            cSPI.SPIExit(FuncEnter)
        End Try
    End Sub
    Private Sub AddNamedPipesConnection()
        ' Only the local machine gets a named pipe agent configuration.
        Dim FuncEnter As Integer
        If ComputerNameUpper = MachineName.LocalMachine.ComputerNameUpper Then
            Try
                FuncEnter = cSPI.SPIEnter(ModuleName & ".AddNamedPipesConnection")
                Using SPIReaderWriterWait.CreateWriteLock(clsSPIComConfig.s_LockDBAndConfig)
                    Dim NewACR As DBAgentConfig.AgentConnectionsRow = Nothing
                    Dim NewNamedPipeConfig As Boolean = False
                    ' Looks for a named pipe agent anywhere in the table, not only among this
                    ' service's rows. No new one is created while any exists.
                    Dim agentNPConfig As DBAgentConfig.AgentConfigsRow = (From c In clsSPIComConfig.s_DBConfig.AgentConfigs
                                                                          Where c.BindingType = SPIStdEnumLib.MFTEnums.BindingTypes.NamedPipes
                                                                          Select c).FirstOrDefault
                    ' Both rows are created only when no pipe agent exists. They are an agent on
                    ' port 0 using Windows encryption and a connection with priority 0 from this
                    ' service to itself, and both are accepted immediately.
                    If agentNPConfig Is Nothing Then
                        agentNPConfig = clsSPIComConfig.s_DBConfig.AgentConfigs.NewAgentConfigsRow

                        With agentNPConfig
                            .AccessName = MachineName.LocalMachine.ComputerName
                            .AgentConfigId = Guid.NewGuid
                            .AlterDate = DBDateZero
                            .AlterUser = "Default"
                            .BindingType = CType(BindingTypes.NamedPipes, Integer)
                            .EncryptionType = EncryptionTypes.Windows
                            .Flags = CType(AgentConfig_Flags.RunService, Integer)
                            .LimitBytesPerMS = 0
                            .LimitPercentOfNet = 1
                            .PortNumber = 0
                            .ProductId = 0
                            .ServiceConfigId = ServiceConfigsRow.ServiceConfigId
                            .TimeoutSeconds = 0
                            clsSPIComConfig.s_DBConfig.AgentConfigs.AddAgentConfigsRow(agentNPConfig)
                            .AcceptChanges()
                        End With
                        NewNamedPipeConfig = True

                        NewACR = clsSPIComConfig.s_DBConfig.AgentConnections.NewAgentConnectionsRow
                        With NewACR
                            .AccessName = agentNPConfig.AccessName
                            .AlterDate = DBDateZero
                            .BestBytesPerMS = 0
                            .Compression = 0
                            .ConnectionId = Guid.NewGuid
                            .DestServiceConfigId = ServiceConfigsRow.ServiceConfigId
                            ' Default to enabling (not disabling) configuration
                            .Flags = 1
                            .Latency = 0
                            .LimitBytesPerMS = 0
                            .LimitPercentOfNet = 1
                            .PerformanceTestDate = DBDateZero
                            .Priority = 0
                            .RouteAgentConfigId = agentNPConfig.AgentConfigId
                            .RouteServiceConfigId = ServiceConfigsRow.ServiceConfigId
                            .SendIPAddress = ""
                            .SourceServiceConfigId = ServiceConfigsRow.ServiceConfigId
                            .TimeoutSeconds = 0
                            clsSPIComConfig.s_DBConfig.AgentConnections.AddAgentConnectionsRow(NewACR)
                            .AcceptChanges()
                            NewNamedPipeConfig = True
                        End With
                    End If

                    ' When the pipe agent already existed, NewACR stays Nothing, so a first-time
                    ' ConnectionConfig is built without a connection row. An existing
                    ' ConnectionConfig is re-pointed only when rows were newly created.
                    If m_NamedPipeConfig Is Nothing Then
                        m_NamedPipeConfig = New ConnectionConfig(Me, agentNPConfig, NewACR)
                    ElseIf NewNamedPipeConfig Then
                        m_NamedPipeConfig.UpdateRecordReferences(agentNPConfig, NewACR)
                    End If
                End Using
            Catch Excep As Exception
                SPI_AssertErrAttach(Excep, "", "")
                Throw
            Finally
                cSPI.SPIExit(FuncEnter)
            End Try
        End If
    End Sub

    Public ReadOnly Property AccessNames As String
        Get
            Dim accessNameList As String = ""
            Using SPIReaderWriterWait.CreateReadLock(clsSPIComConfig.s_LockDBAndConfig)
                ' Distinct uses the default case-sensitive string comparison, so names that differ
                ' only in case both appear. With no destinations the result is an empty string.
                Dim anList As List(Of String) = (From d In DestinationConfigs Select d.AccessName).Distinct.ToList
                If anList.Count > 0 Then accessNameList = String.Join(", ", anList.ToArray)
            End Using
            Return accessNameList
        End Get
    End Property

    ''' <summary>
    ''' Creates up to two agent rows for this service and, where required, matching connections from
    ''' the local machine, accepting every row at once. It then rebuilds destinations when this
    ''' computer does not listen or listens only on the named pipe.
    ''' </summary>
    Friend Sub CreateDefaultAgentConfigs(AccessName As String, ConfigFlags As AgentConfig_Flags, Optional BindingType As BindingTypes = BindingTypes.Tcp, Optional EncryptionType As EncryptionTypes = 0, Optional PortNumber As Integer = 0)
        Dim FuncEnter As Integer
        Try
            FuncEnter = cSPI.SPIEnter(ModuleName & ".CreateDefaultAgentConfigs")
            Using SPIReaderWriterWait.CreateWriteLock(clsSPIComConfig.s_LockDBAndConfig)
                ' An empty or Nothing access name falls back to this computer's name.
                If Len(AccessName) = 0 Then AccessName = ComputerName

                ' Unless the caller asked for a legacy or diskless agent, RunService is added to
                ' the flags.
                If (ConfigFlags And AgentConfig_Flags.IsLegacyOrDiskless) = 0 Then ConfigFlags = ConfigFlags Or AgentConfig_Flags.RunService

                If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg(String.Format("AccessName={0}, ConfigFlags={1}, BindingType={2}, EncryptionType={3}, PortNumber={4}", AccessName, ConfigFlags, BindingType, EncryptionType, PortNumber), True, True)

                Dim datAgentConfigs_LE As DBAgentConfig.AgentConfigsRow = Nothing
                ' The main agent row is skipped when the owner reports outbound status only. Its
                ' AlterDate is first set to the current time and replaced by DBDateZero when
                ' RunService is among the flags.
                If Not clsSPIComConfig.OutboundStatusOnly Then
                    datAgentConfigs_LE =
                        clsSPIComConfig.s_DBConfig.AgentConfigs.NewAgentConfigsRow()
                    With datAgentConfigs_LE
                        .AccessName = AccessName
                        .AgentConfigId = Guid.NewGuid
                        .AlterDate = Date.UtcNow
                        .AlterUser = "System"
                        .BindingType = BindingType
                        .EncryptionType = EncryptionType
                        .Flags = ConfigFlags
                        If (ConfigFlags And AgentConfig_Flags.RunService) <> 0 Then
                            .AlterDate = DBDateZero
                        End If
                        ' Most of these fields are not useful but must have a value
                        .LimitBytesPerMS = 0
                        .LimitPercentOfNet = 1
                        .PortNumber = PortNumber
                        .ProductId = 0
                        .ServiceConfigId = ServiceConfigsRow.ServiceConfigId
                        .TimeoutSeconds = 0
                        clsSPIComConfig.s_DBConfig.AgentConfigs.AddAgentConfigsRow(datAgentConfigs_LE)
                        .AcceptChanges()
                        If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg(String.Format("Created default AgentConfigsRow ComputerName={0}", ComputerName), True, True)
                    End With
                End If

                Dim datAgentConfigsDL As DBAgentConfig.AgentConfigsRow = Nothing
                ' The configuration agent is created when the flags lack ReceiveDiskless or when
                ' no main agent was made. Flags of RunService give both rows; ReceiveDiskless with
                ' a main agent gives only the main one. This agent carries ReceiveDiskless and
                ' RunService and the default configuration encryption.
                If ((ConfigFlags And AgentConfig_Flags.ReceiveDiskless) = 0) OrElse
                        datAgentConfigs_LE Is Nothing Then
                    datAgentConfigsDL =
                        clsSPIComConfig.s_DBConfig.AgentConfigs.NewAgentConfigsRow()
                    With datAgentConfigsDL
                        .AccessName = AccessName
                        .AgentConfigId = Guid.NewGuid
                        .AlterDate = DBDateZero
                        .AlterUser = "System"
                        .BindingType = BindingType
                        .EncryptionType = CInt(ConnectionConfig.DefaultConfigEncryptionType)
                        .Flags = ConfigFlags Or AgentConfig_Flags.ReceiveDiskless Or
                            AgentConfig_Flags.RunService
                        ' Most of these fields are not useful but must have a value
                        .LimitBytesPerMS = 0
                        .LimitPercentOfNet = 1
                        .PortNumber = PortNumber
                        .ProductId = 0
                        .ServiceConfigId = ServiceConfigsRow.ServiceConfigId
                        .TimeoutSeconds = 0
                        clsSPIComConfig.s_DBConfig.AgentConfigs.AddAgentConfigsRow(datAgentConfigsDL)
                        .AcceptChanges()
                        If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg(String.Format("Created config default AgentConfigsRow ComputerName={0}", ComputerName), True, True)
                    End With
                End If

                ' Connection rows from the local machine are added when this computer is remote,
                ' or when the running program id is neither the server nor the client id tested
                ' here. Otherwise the new agents get no connection rows.
                If ComputerNameUpper <> MachineName.LocalMachine.ComputerNameUpper OrElse
                        (cSPI.SPIProgramId <> SPIProgramIds.ConnectUltra_server AndAlso
                         cSPI.SPIProgramId <> SPIProgramIds.ConnectUltra_client) Then
                    ' Get the ServiceConfigId for the Source Host.
                    Dim ServiceConfigIdLocal As Guid = Me.ServiceConfigId

                    ' The owner finds or creates the local machine's ServiceConfig, and its id
                    ' becomes the source of each new connection.
                    ServiceConfigIdLocal = clsSPIComConfig.FindOrCreateServiceConfig2(MachineName.LocalMachine.ComputerName, False, "", AgentConfig_Flags.RunService, BindingTypes.Tcp, EncryptionTypes.None, 0, 0).ServiceConfigId

                    If datAgentConfigs_LE IsNot Nothing Then
                        Dim LePathR As DBAgentConfig.AgentConnectionsRow =
                            clsSPIComConfig.s_DBConfig.AgentConnections.NewAgentConnectionsRow
                        With LePathR
                            .AccessName = AccessName
                            .AlterDate = DBDateZero
                            .BestBytesPerMS = 0
                            .Compression = 0
                            .ConnectionId = Guid.NewGuid
                            .DestServiceConfigId = ServiceConfigsRow.ServiceConfigId
                            .Flags = 1
                            .Latency = 0
                            .LimitBytesPerMS = 0
                            .LimitPercentOfNet = 1
                            .PerformanceTestDate = DBDateZero
                            ' Each agent row made above gets one connection with priority 100,
                            ' accepted at once, with this service as both its route and its
                            ' destination.
                            .Priority = 100
                            .RouteAgentConfigId = datAgentConfigs_LE.AgentConfigId
                            .RouteServiceConfigId = ServiceConfigsRow.ServiceConfigId
                            .SendIPAddress = ""
                            .SourceServiceConfigId = ServiceConfigIdLocal
                            .TimeoutSeconds = 0
                            clsSPIComConfig.s_DBConfig.AgentConnections.AddAgentConnectionsRow(LePathR)
                            clsSPIComConfig.s_DBConfig.AgentConnections.AcceptChanges()
                            If cSPI.cSPILog.LogIsActive Then
                                cSPI.cSPILog.InsertMsg(String.Format("Created default AgentConnectionsRow from {0} to AccessName={1}, EncryptionType={2}", MachineName.LocalMachine.ComputerName, .AccessName, CType(datAgentConfigs_LE.EncryptionType, EncryptionTypes)), True, True)
                            End If
                        End With
                    End If

                    If datAgentConfigsDL IsNot Nothing Then
                        Dim DLPathR As DBAgentConfig.AgentConnectionsRow =
                            clsSPIComConfig.s_DBConfig.AgentConnections.NewAgentConnectionsRow
                        With DLPathR
                            .AccessName = AccessName
                            .AlterDate = DBDateZero
                            .BestBytesPerMS = 0
                            .Compression = 0
                            .ConnectionId = Guid.NewGuid
                            .DestServiceConfigId = ServiceConfigsRow.ServiceConfigId
                            .Flags = 1
                            .Latency = 0
                            .LimitBytesPerMS = 0
                            .LimitPercentOfNet = 1
                            .PerformanceTestDate = DBDateZero
                            .Priority = 100
                            .RouteAgentConfigId = datAgentConfigsDL.AgentConfigId
                            .RouteServiceConfigId = ServiceConfigsRow.ServiceConfigId
                            .SendIPAddress = ""
                            .SourceServiceConfigId = ServiceConfigIdLocal
                            .TimeoutSeconds = 0
                            clsSPIComConfig.s_DBConfig.AgentConnections.AddAgentConnectionsRow(DLPathR)
                            clsSPIComConfig.s_DBConfig.AgentConnections.AcceptChanges()
                            If cSPI.cSPILog.LogIsActive Then
                                cSPI.cSPILog.InsertMsg(String.Format("Created default AgentConnectionsRow from {0} to AccessName={1}, EncryptionType={2}", MachineName.LocalMachine.ComputerName, .AccessName, CType(datAgentConfigsDL.EncryptionType, EncryptionTypes)), True, True)
                            End If
                        End With
                    End If
                End If

                ' Destinations are rebuilt when this computer does not listen or listens only on
                ' the named pipe. Passing CreateDefault False stops the Finally block of
                ' BuildDestinationConfigs from calling this method again.
                If ListenPorts Is Nothing OrElse (ListenPorts.Count = 1 AndAlso
                     ListenPorts(0).BindingType = BindingTypes.NamedPipes) Then
                    BuildDestinationConfigs(CreateDefault:=False)
                End If
            End Using
        Catch Excep As Exception
            SPI_AssertErrAttach(Excep, "", "")
            Throw
        Finally
            cSPI.SPIExit(FuncEnter)
        End Try
    End Sub
    Public Sub RefreshLocalDB()
        Dim FuncEnter As Integer
        Try
            FuncEnter = cSPI.SPIEnter(ModuleName & ".RefreshLocalDB")

            ' Avoid having to catch an exception for a missing configuration file
            If Not File.Exists(clsSPIComConfig.ConfigPath) Then Return
            cSPI.cSPILog.InsertMsg(String.Format("Reading configuration from {0}", clsSPIComConfig.ConfigPath), True, True)

            Dim FileDBConfig As New DBAgentConfig
            With FileDBConfig
                ' Constraints are off while the file loads and are switched back on afterwards, so
                ' the data is checked once as a whole. Re-enabling them throws if the loaded rows
                ' break a constraint.
                .EnforceConstraints = False
                .Clear()
                .ReadXml(clsSPIComConfig.ConfigPath, XmlReadMode.Auto)
                .EnforceConstraints = True
                ' A file with no service configurations is ignored, which leaves the shared
                ' dataset untouched.
                If .ServiceConfigs.Rows.Count = 0 Then Return
                .AcceptChanges()

                ' The file's rows, already accepted, are validated by the owner and then merged
                ' into the shared dataset.
                clsSPIComConfig.ValidateConfigDB(FileDBConfig)

                clsSPIComConfig.MergeDataset(FileDBConfig, Guid.Empty, False)
            End With
        Catch Excep As Exception
            SPI_AssertErrAttach(Excep, "", "")
            Throw
        Finally
            cSPI.SPIExit(FuncEnter)
        End Try
    End Sub
    ''' <summary>
    ''' Adds one TCP agent row to this service, with a port above the existing ones. It then
    ''' rebuilds destinations with defaults allowed.
    ''' </summary>
    Public Function AddConnection() As ConnectionConfig
        Dim FuncEnter As Integer
        Dim NewConnectionConfig As ConnectionConfig = Nothing
        Try
            FuncEnter = cSPI.SPIEnter(ModuleName & ".AddConnection")
            Using SPIReaderWriterWait.CreateWriteLock(clsSPIComConfig.s_LockDBAndConfig)
                Dim NewPortNumber As Integer = 0
                Dim EncryptionType As EncryptionTypes = 0
                Dim ConfigFlags As AgentConfig_Flags = AgentConfig_Flags.ConfigurationAccepted
                'Try to get TCPIP ConnectionConfig

                Dim AgentQuery = (From c In clsSPIComConfig.s_DBConfig.AgentConfigs
                                  Where c.ServiceConfigId = ServiceConfigsRow.ServiceConfigId And c.BindingType = CType(BindingTypes.Tcp, Integer)
                                  Order By c.PortNumber Descending
                                  Select c.PortNumber, AgentEncryptionType = c.EncryptionType, c.Flags).ToList
                ' When there is no TCP agent yet, the new one becomes the configuration agent,
                ' with ReceiveDiskless, the default configuration encryption and port 0.
                If AgentQuery.Count = 0 Then
                    ConfigFlags = ConfigFlags Or AgentConfig_Flags.ReceiveDiskless
                    EncryptionType = ConnectionConfig.DefaultConfigEncryptionType
                Else
                    ' Otherwise the port is one above the highest non-diskless TCP port, with port
                    ' 0 standing for DefaultTCPPort. A highest port of 0 gives DefaultTCPPort + 1,
                    ' and a highest port of 5001 gives 5002. If every TCP agent is diskless, the
                    ' port stays 0.
                    Dim LastConf = (From p In AgentQuery
                                    Where (p.Flags And AgentConfig_Flags.ReceiveDiskless) = 0
                                    Order By p.PortNumber Descending
                                    Select p).FirstOrDefault
                    If LastConf IsNot Nothing Then
                        If LastConf.PortNumber = 0 Then
                            NewPortNumber = clsSPIComConfig.DefaultTCPPort + 1
                        Else
                            NewPortNumber = LastConf.PortNumber + 1
                        End If
                    End If
                End If

                Dim datAgentConfigs As DBAgentConfig.AgentConfigsRow = clsSPIComConfig.s_DBConfig.AgentConfigs.NewAgentConfigsRow()
                With datAgentConfigs
                    .AccessName = ComputerName
                    .AgentConfigId = Guid.NewGuid
                    .AlterDate = Date.UtcNow
                    .AlterUser = SPIBaseW.UserAndMachineNames
                    .BindingType = CType(BindingTypes.Tcp, Integer)
                    .EncryptionType = CType(EncryptionType, Integer)
                    .Flags = CType(ConfigFlags, Integer)
                    ' AlterDate stays at the current time unless RunService is among the flags.
                    If (ConfigFlags And AgentConfig_Flags.RunService) <> 0 Then
                        .AlterDate = DBDateZero
                    End If
                    ' Most of these fields are not useful but must have a value
                    .LimitBytesPerMS = 0
                    .LimitPercentOfNet = 1
                    .PortNumber = NewPortNumber
                    .ProductId = 0
                    .ServiceConfigId = ServiceConfigsRow.ServiceConfigId
                    .TimeoutSeconds = 0
                    ' The new row is added without AcceptChanges, so it stays in Added state.
                    clsSPIComConfig.s_DBConfig.AgentConfigs.AddAgentConfigsRow(datAgentConfigs)
                    NewConnectionConfig = New ConnectionConfig(Me, datAgentConfigs)
                End With

                ' Reload the Destination configuration
                BuildDestinationConfigs(CreateDefault:=True)
            End Using
        Catch Excep As Exception
            SPI_AssertErrAttach(Excep, "", "")
            Throw
        Finally
            cSPI.SPIExit(FuncEnter)
        End Try
        ' Returns the ConnectionConfig built from the new row. It is a separate object from any
        ' that BuildDestinationConfigs puts into the collections.
        Return NewConnectionConfig
    End Function
    Public ReadOnly Property DBGUID As Guid
        Get
            If _ServiceConfigsRow Is Nothing Then Return Guid.Empty
            Return ServiceConfigsRow.DBGUID
        End Get
    End Property
    ''' <summary>
    ''' Public entry point that also writes the XML database after a successful delete.
    ''' </summary>
    Public Sub DeleteConnection(AgentConfigId As Guid)
        DeleteConnectionInternal(AgentConfigId, True)
    End Sub
    ''' <summary>
    ''' Removes a configuration by AgentConfigId from the in-memory collections and removes its
    ''' AgentConfigs row from the dataset.
    ''' </summary>
    Friend Sub DeleteConnectionInternal(AgentConfigId As Guid, SaveLocalDB As Boolean)
        'Delete specified configuration 
        Dim FuncEnter As Integer

        Try
            FuncEnter = cSPI.SPIEnter(ModuleName & ".DeleteConnectionInternal")
            Using SPIReaderWriterWait.CreateWriteLock(clsSPIComConfig.s_LockDBAndConfig)
                ' Destinations are searched first and then listen ports. An id found in neither
                ' returns without touching the dataset. Only removing a destination clears the
                ' current connection.
                Dim DeletedConfig = (From c In DestinationConfigs
                                     Where c.AgentConfigId = AgentConfigId
                                     Select c).FirstOrDefault
                If DeletedConfig Is Nothing Then
                    If ListenPorts Is Nothing Then Return
                    DeletedConfig = (From c In ListenPorts
                                     Where c.AgentConfigId = AgentConfigId
                                     Select c).FirstOrDefault
                    If DeletedConfig Is Nothing Then Return Else ListenPorts.Remove(DeletedConfig)
                Else
                    DestinationConfigs.Remove(DeletedConfig)

                    CurrentConnectionConfig = Nothing
                End If
                Dim datAgentConfigs As DBAgentConfig.AgentConfigsRow = (From c In clsSPIComConfig.s_DBConfig.AgentConfigs
                                                                        Where c.AgentConfigId = AgentConfigId
                                                                        Select c).FirstOrDefault
                If datAgentConfigs IsNot Nothing Then
                    ' Delete followed by AcceptChanges on the whole dataset removes the row at
                    ' once and also commits any other pending changes. The file is written only
                    ' when SaveLocalDB is True.
                    datAgentConfigs.Delete()
                    clsSPIComConfig.s_DBConfig.AcceptChanges()
                    If SaveLocalDB Then clsSPIComConfig.WriteXMLDatabase()
                End If
                ' The outbound list is rebuilt from the remaining destinations, and the current
                ' connection is then loaded, or chosen again if it was cleared.
                LoadOutboundConnections()

                LoadCurrentConnectionConfig()
            End Using
        Catch Excep As Exception
            SPI_AssertErrAttach(Excep, "", "")
            Throw
        Finally
            cSPI.SPIExit(FuncEnter)
        End Try
    End Sub

    Public Function DuplicateAccessNameUse(AccessName As String) As String
        Dim FuncEnter As Integer
        Dim DuplicatedComputerName As String = ""
        Try
            FuncEnter = cSPI.SPIEnter(ModuleName & ".DuplicateAccessNameUse")
            Using SPIReaderWriterWait.CreateReadLock(clsSPIComConfig.s_LockDBAndConfig)
                ' AccessName is upper-cased once. Matching rows from other computers that have a
                ' database are joined, so a computer with two matching agents appears twice. The
                ' result is an empty string when nothing matches.
                AccessName = AccessName.ToUpperInvariant()

                Dim UsedByComputers() As String =
                   (From s In clsSPIComConfig.s_DBConfig.ServiceConfigs
                    Join a In clsSPIComConfig.s_DBConfig.AgentConfigs On s.ServiceConfigId Equals a.ServiceConfigId
                    Where (a.AccessName.ToUpperInvariant = AccessName AndAlso
                        s.DBGUID <> Guid.Empty AndAlso
                        s.ComputerName.ToUpperInvariant <> ComputerNameUpper)
                    Select s.ComputerName).ToArray

                If UsedByComputers IsNot Nothing AndAlso UsedByComputers.Length > 0 Then
                    DuplicatedComputerName = String.Join(", ", UsedByComputers)
                End If
            End Using
        Catch Excep As Exception
            SPI_AssertErrAttach(Excep, "", "")
            Throw
        Finally
            cSPI.SPIExit(FuncEnter)
        End Try
        Return DuplicatedComputerName
    End Function

    Public Function AvailableConnectionConfigs() As List(Of ConnectionConfig)
        ' Used to create a read lock
        Using SPIReaderWriterWait.CreateReadLock(clsSPIComConfig.s_LockDBAndConfig)
            ' Returns the list object itself rather than a copy. LoadOutboundConnections swaps in
            ' a new list instead of editing the one handed out.
            Return _AvailableConnectionConfigs
        End Using
    End Function
    Private _AvailableConnectionConfigs As List(Of ConnectionConfig)
    Friend Sub LoadOutboundConnections()
        Dim FuncEnter As Integer
        Try
            FuncEnter = cSPI.SPIEnter(ModuleName & "." & System.Reflection.MethodBase.GetCurrentMethod().Name)

            Using SPIReaderWriterWait.CreateWriteLock(clsSPIComConfig.s_LockDBAndConfig)
                ' A new list is built on every call, so references handed out earlier keep their
                ' contents. For the local machine the named pipe configuration is created first if
                ' it is missing.
                _AvailableConnectionConfigs = New List(Of ConnectionConfig)
                If ComputerNameUpper = MachineName.LocalMachine.ComputerNameUpper Then
                    If m_NamedPipeConfig Is Nothing Then AddNamedPipesConnection()
                End If

                ' Destinations are sorted by Priority, BindingType and Port. The exchange
                ' configuration is appended afterwards when it is not already among them.
                Dim newAvailConfigs As List(Of ConnectionConfig) =
                    (From c In DestinationConfigs
                     Order By c.Priority, c.BindingType, c.Port
                     Select c).ToList

                _AvailableConnectionConfigs.AddRange(newAvailConfigs)

                If DestExchangeConfig IsNot Nothing AndAlso Not _AvailableConnectionConfigs.Contains(DestExchangeConfig) Then
                    _AvailableConnectionConfigs.Add(DestExchangeConfig)
                End If
            End Using
        Catch Excep As Exception
            SPI_AssertErrAttach(Excep, "", "")
            Throw
        Finally
            cSPI.SPIExit(FuncEnter)
        End Try
    End Sub

    Friend _CurrentConnectionConfig As ConnectionConfig

    Public Property CurrentConnectionConfig As ConnectionConfig
        Get
            Return _CurrentConnectionConfig
        End Get
        Set(value As ConnectionConfig)
            ' Assigning the same reference exits before the lock is taken, so reassigning the
            ' current value logs nothing.
            If value Is _CurrentConnectionConfig Then Return
            Using SPIReaderWriterWait.CreateWriteLock(clsSPIComConfig.s_LockDBAndConfig)
                _CurrentConnectionConfig = value
                If cSPI.cSPILog.LogIsActive Then
                    If _CurrentConnectionConfig Is Nothing Then
                        cSPI.cSPILog.InsertMsg(String.Format("CurrentConnectionConfig on {0} changed to Nothing", ComputerName), True, True)
                    Else
                        cSPI.cSPILog.InsertMsg(String.Format("CurrentConnectionConfig on {0} changed to {1} Port {2}, {3}, AgentConfigId={4}", ComputerName, _CurrentConnectionConfig.BindingType, _CurrentConnectionConfig.PortResolved, _CurrentConnectionConfig.EncryptionTypeResolved, _CurrentConnectionConfig.AgentConfigId), True, True)
                    End If
                End If
            End Using
        End Set
    End Property
    Private Sub LoadCurrentConnectionConfig()
        ' With a current connection, only its agent connection is reloaded. Otherwise, under the
        ' write lock and after checking again, the first listen port is chosen, then the first
        ' available outbound configuration. With neither available the current connection stays
        ' Nothing.
        If _CurrentConnectionConfig IsNot Nothing Then
            _CurrentConnectionConfig.LoadAgentConnection()
        Else
            Dim FuncEnter As Integer
            Try
                FuncEnter = cSPI.SPIEnter(ModuleName & "." & System.Reflection.MethodBase.GetCurrentMethod().Name)
                Using SPIReaderWriterWait.CreateWriteLock(clsSPIComConfig.s_LockDBAndConfig)
                    If _CurrentConnectionConfig Is Nothing Then
                        ' Count is used as a Boolean here, so any non-zero count counts as True.
                        ' The same applies to AvailConfigs below.
                        If ListenPorts IsNot Nothing AndAlso ListenPorts.Count Then
                            _CurrentConnectionConfig = ListenPorts(0)
                            If cSPI.cSPILog.LogIsActive Then
                                cSPI.cSPILog.InsertMsg(String.Format("CurrentConnectionConfig on {0} changed to {1} Port {2}, {3}, AgentConfigId={4}", ComputerName, _CurrentConnectionConfig.BindingType, _CurrentConnectionConfig.PortResolved, _CurrentConnectionConfig.EncryptionTypeResolved, _CurrentConnectionConfig.AgentConfigId), True, True)
                            End If
                        Else
                            Dim AvailConfigs As List(Of ConnectionConfig) = AvailableConnectionConfigs()
                            If AvailConfigs IsNot Nothing AndAlso AvailConfigs.Count Then
                                _CurrentConnectionConfig = AvailConfigs(0)
                                If cSPI.cSPILog.LogIsActive Then
                                    cSPI.cSPILog.InsertMsg(String.Format("CurrentConnectionConfig on {0} changed to {1} Port {2}, {3}, AgentConfigId={4}", ComputerName, _CurrentConnectionConfig.BindingType, _CurrentConnectionConfig.PortResolved, _CurrentConnectionConfig.EncryptionTypeResolved, _CurrentConnectionConfig.AgentConfigId), True, True)
                                End If
                            End If
                        End If
                    End If
                    If _CurrentConnectionConfig IsNot Nothing Then _CurrentConnectionConfig.LoadAgentConnection()
                End Using
            Catch Excep As Exception
                SPI_AssertErrAttach(Excep, "", "")
                Throw
            Finally
                cSPI.SPIExit(FuncEnter)
            End Try
        End If
    End Sub
    Public ReadOnly Property CurConnAccessName As String
        Get
            ' Each CurConn property first makes sure a current connection is chosen and loaded, so
            ' reading one may select a connection and log the choice. Each property then falls
            ' back to a service-level value when none exists; here the fallback is the computer
            ' name.
            LoadCurrentConnectionConfig()

            ' Use the current ConnectionConfig to select the AccessName
            Using SPIReaderWriterWait.CreateReadLock(clsSPIComConfig.s_LockDBAndConfig)
                If Me.CurrentConnectionConfig Is Nothing Then Return ComputerName
                Return Me.CurrentConnectionConfig.AccessName
            End Using
        End Get
    End Property
    Public ReadOnly Property CurConnSendIPAddress As IPAddress
        Get
            LoadCurrentConnectionConfig()

            Using SPIReaderWriterWait.CreateReadLock(clsSPIComConfig.s_LockDBAndConfig)
                If Me.CurrentConnectionConfig Is Nothing Then Return Nothing
                Return Me.CurrentConnectionConfig.SendIPAddress
            End Using
        End Get
    End Property
    Public Property CurConnLastDestFailureTime As Date
        Get
            LoadCurrentConnectionConfig()

            Using SPIReaderWriterWait.CreateReadLock(clsSPIComConfig.s_LockDBAndConfig)
                If Me.CurrentConnectionConfig Is Nothing Then Return DBDateZero
                Return CurrentConnectionConfig.LastDestFailureTime
            End Using
        End Get
        Set(value As Date)
            ' Unlike the getter, the setter does not choose a connection first. It only stores the
            ' failure time when a current connection already exists.
            Using SPIReaderWriterWait.CreateWriteLock(clsSPIComConfig.s_LockDBAndConfig)
                If Me.CurrentConnectionConfig IsNot Nothing Then CurrentConnectionConfig.LastDestFailureTime = value
            End Using
        End Set
    End Property
    ' Return the current connection's LimitBytesPerMS if it is set and lower than the service's DestLimitBytesPerMS
    Public ReadOnly Property CurConnLimitBytesPerMS As Double
        Get
            ' Example: a service limit of 1000 with a connection limit of 500 gives 500, and a
            ' connection limit of 0 or 2000 gives 1000. A service limit of 0 with a connection
            ' limit of 500 gives 0, because 500 is not below 0.
            Dim serviceDestLimit As Double = Me.DestLimitBytesPerMS

            LoadCurrentConnectionConfig()

            Using SPIReaderWriterWait.CreateReadLock(clsSPIComConfig.s_LockDBAndConfig)
                If Me.CurrentConnectionConfig Is Nothing Then Return serviceDestLimit
                If Me.CurrentConnectionConfig.LimitBytesPerMS <> 0 AndAlso Me.CurrentConnectionConfig.LimitBytesPerMS < serviceDestLimit Then Return Me.CurrentConnectionConfig.LimitBytesPerMS
                Return serviceDestLimit
            End Using
        End Get
    End Property
    Public ReadOnly Property CurConnLimitPercentOfNet() As Double
        Get
            LoadCurrentConnectionConfig()

            Using SPIReaderWriterWait.CreateReadLock(clsSPIComConfig.s_LockDBAndConfig)
                ' The fallback of 1 means the whole network, the same as the service-level
                ' fraction default.
                If Me.CurrentConnectionConfig Is Nothing Then Return 1
                Return Me.CurrentConnectionConfig.LimitPercentOfNet
            End Using
        End Get
    End Property
    Public ReadOnly Property CurConnBindingType() As BindingTypes
        Get
            LoadCurrentConnectionConfig()

            Using SPIReaderWriterWait.CreateReadLock(clsSPIComConfig.s_LockDBAndConfig)
                If Me.CurrentConnectionConfig Is Nothing Then Return BindingTypes.Tcp
                Return Me.CurrentConnectionConfig.BindingType
            End Using
        End Get
    End Property
    Public ReadOnly Property CurConnEncryptionType() As EncryptionTypes
        Get
            LoadCurrentConnectionConfig()

            Using SPIReaderWriterWait.CreateReadLock(clsSPIComConfig.s_LockDBAndConfig)
                ' Without a connection the class default encryption is reported, the same value to
                ' which an encryption of 0 is resolved elsewhere.
                If Me.CurrentConnectionConfig Is Nothing Then Return ConnectionConfig.DefaultEncryptionType
                Return Me.CurrentConnectionConfig.EncryptionTypeResolved
            End Using
        End Get
    End Property
    Public ReadOnly Property CurConnPort() As Integer
        Get
            LoadCurrentConnectionConfig()

            Using SPIReaderWriterWait.CreateReadLock(clsSPIComConfig.s_LockDBAndConfig)
                If Me.CurrentConnectionConfig Is Nothing Then Return 0
                Return Me.CurrentConnectionConfig.PortResolved
            End Using
        End Get
    End Property
    Public ReadOnly Property CurConnTimeoutSeconds() As Integer
        Get
            LoadCurrentConnectionConfig()

            Using SPIReaderWriterWait.CreateReadLock(clsSPIComConfig.s_LockDBAndConfig)
                If Me.CurrentConnectionConfig Is Nothing Then Return Me.TimeoutSeconds
                ' A non-zero connection timeout converts to True and wins. Example: 30 on the
                ' connection gives 30, while 0 on the connection gives the service TimeoutSeconds.
                If Me.CurrentConnectionConfig.TimeoutSeconds Then Return Me.CurrentConnectionConfig.TimeoutSeconds
                Return Me.TimeoutSeconds
            End Using
        End Get
    End Property
    Public ReadOnly Property CurConnNeedRoutingService As Boolean
        Get
            LoadCurrentConnectionConfig()

            Using SPIReaderWriterWait.CreateReadLock(clsSPIComConfig.s_LockDBAndConfig)
                If Me.CurrentConnectionConfig Is Nothing Then Return False
                Return Me.CurrentConnectionConfig.NeedRoutingService
            End Using
        End Get
    End Property
    Public ReadOnly Property CurConnAgentConfigId As Guid
        Get
            LoadCurrentConnectionConfig()

            Using SPIReaderWriterWait.CreateReadLock(clsSPIComConfig.s_LockDBAndConfig)
                ' Guid.Empty here, and in CurConnDestinationConfigId, signals that no current
                ' connection could be chosen.
                If Me.CurrentConnectionConfig Is Nothing Then Return Guid.Empty
                Return Me.CurrentConnectionConfig.AgentConfigId
            End Using
        End Get
    End Property
    Public ReadOnly Property CurConnDestinationConfigId As Guid
        Get
            LoadCurrentConnectionConfig()

            Using SPIReaderWriterWait.CreateReadLock(clsSPIComConfig.s_LockDBAndConfig)
                If Me.CurrentConnectionConfig Is Nothing Then Return Guid.Empty
                Return Me.CurrentConnectionConfig.DestinationConfigId
            End Using
        End Get
    End Property

    Public Function BuildConnectionDataSet() As String
        ' The shared configuration database is copied under a read lock
        Dim strServiceXML As String
        Dim localConfigDB As DBAgentConfig

        Dim ListServiceConfigId As List(Of Guid)

        ' Only the copy is made under the read lock. All pruning and signing below work on the
        ' private copy, so the shared dataset is never changed by this method.
        Using SPIReaderWriterWait.CreateReadLock(clsSPIComConfig.s_LockDBAndConfig)
            ' Clone the master config database
            localConfigDB = CType(clsSPIComConfig.s_DBConfig.Copy, DBAgentConfig)
        End Using
        ' Remove the Empty DBGUID source databases record
        Dim LocalSrcDBR As DBAgentConfig.SourceDatabasesRow = localConfigDB.SourceDatabases.FindByDBGUID(Guid.Empty)
        If LocalSrcDBR IsNot Nothing Then
            LocalSrcDBR.Delete()
            localConfigDB.AcceptChanges()
        End If

        ' Network adapter rows are dropped from the copy before it is serialised.
        localConfigDB.NetAdapters.Clear()

        ' Keep only the service configurations that are routes or destinations of this service's connections
        ListServiceConfigId =
                (From c In localConfigDB.AgentConnections
                 Where c.SourceServiceConfigId = ServiceConfigId
                 Select c.RouteServiceConfigId).Distinct.ToList
        ' The copy keeps every route and destination of connections whose source is this service,
        ' plus this service itself. All other service configurations are deleted from it.
        Dim DestSvcCfgIds =
                (From c In localConfigDB.AgentConnections
                 Where c.SourceServiceConfigId = ServiceConfigId
                 Select c.DestServiceConfigId).Distinct.ToList
        For Each SCIdR In DestSvcCfgIds
            If Not ListServiceConfigId.Contains(SCIdR) Then ListServiceConfigId.Add(SCIdR)
        Next

        If Not ListServiceConfigId.Contains(Me.ServiceConfigId) Then ListServiceConfigId.Add(ServiceConfigId)
        Dim DestSCfgs =
            (From s In localConfigDB.ServiceConfigs
             Where Not ListServiceConfigId.Contains(s.ServiceConfigId)
             Select s).ToList
        For Each DCfgR In DestSCfgs
            DCfgR.Delete()
        Next

        ' AcceptChanges makes the deletions final, so the XML holds only the kept rows.
        localConfigDB.AcceptChanges()
        ' Set all UTC date fields to the correct kind
        ForceAllUTCTimes(localConfigDB)

        ' Store the public key of a new RSA key pair in the first source database
        Dim SecretKeyEnc As New RSACryptoServiceProvider
        ' A new RSA key pair is generated on each call. Its public half is stored in the first
        ' source database row, and its private half signs the document below, so the signature can
        ' be checked with the key carried inside the document.
        localConfigDB.SourceDatabases(0).PublicKey = SecretKeyEnc.ToXmlString(False)

        localConfigDB.AcceptChanges()

        Using XmlOut = New StringWriter
            ' Written without the schema, so the output holds data only.
            localConfigDB.WriteXml(XmlOut, XmlWriteMode.IgnoreSchema)

            XmlOut.Flush()

            strServiceXML = XmlOut.GetStringBuilder.ToString
        End Using

        ' Sign the XML document with the private key
        Using New SPILicense(cSPI)

            ' Signing happens inside a SPILicense scope that is created for cSPI and disposed
            ' right after.
            strServiceXML = New Signing().SignXmlDocument(strServiceXML, SecretKeyEnc.ToXmlString(True))
        End Using

        Return strServiceXML
    End Function


    ' Dispose all managed objects
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Managed cleanup runs only once. It removes this instance from the owner's
        ' s_ServiceConfigs by its upper-cased computer name and empties the collections. Errors in
        ' this block are reported through SPI_AssertNotify and are not rethrown.
        If Not disposedValue Then
            If disposing Then
                Dim FuncEnter As Integer
                Try
                    FuncEnter = cSPI.SPIEnter(ModuleName & ".Dispose")
                    Using SPIReaderWriterWait.CreateWriteLock(clsSPIComConfig.s_LockDBAndConfig)
                        clsSPIComConfig.s_ServiceConfigs.Remove(ComputerNameUpper)
                        DestinationConfigs.Clear()
                        CurrentConnectionConfig = Nothing
                        ListenPorts = Nothing
                    End Using
                Catch ex As Exception
                    SPI_AssertNotify(ex, "", "")
                Finally
                    cSPI.SPIExit(FuncEnter)
                End Try
            End If
        End If

        ' Set even when the method is called with disposing False, so any later call does nothing.
        disposedValue = True
    End Sub
    Private disposedValue As Boolean ' To detect redundant calls

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose() above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
End Class
