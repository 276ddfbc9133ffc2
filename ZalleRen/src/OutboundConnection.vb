' Describes one outbound connection to an agent and derives the addresses, ports and labels used
' to reach or listen for it. The constructor fills the settings from an agent config row and
' optionally overrides them from an agent connection row. When the target computer is the local
' machine, it then replaces the access name last. Read-only properties resolve the unset values at
' read time: the timeout falls back to the computer config, a zero port to a default, and an unset
' encryption to the shared default. BaseUri turns the binding type into a URI scheme, and
' BaseAddrList calls it once or once per selected network adapter to build the listen addresses.
Imports SPIStdBaseLib.SPICollections
Imports SPIBase = SPIStdBaseLib.SPIBase
Imports SPIStdEnumLib
Imports SPIStdBaseWLib
Imports System.Text

Public Class OutboundConnection
    Private Const ModuleName As String = "OutboundConnection"

    ''' <summary>
    ''' The owning computer config, set once in the constructor. It supplies the port description,
    ''' the default TCP port, the fallback timeout, the adapter selection and the ListenPorts list
    ''' that EnableUseForConfiguration scans.
    ''' </summary>
    Private m_ComputerConfig As ComputerConfig

    Public Property LastDestFailureTime As Date = SPIBase.DBDateZero


    '------------------ Start of ConnectionConfig Properties ------------------------------------------
    Public ReadOnly Property PortDescription As String
        Get
            Return m_ComputerConfig.clsSPIComConfig.PortDescription
        End Get
    End Property
    ''' <summary>
    ''' Set only when an agent connection row is given: True when its route service differs from its
    ''' destination service; otherwise it stays False.
    ''' </summary>
    Public ReadOnly Property NeedRoutingService As Boolean
    Public ReadOnly Property RouteServiceConfigId As Guid
    Public ReadOnly Property Priority As Byte
    Public ReadOnly Property Compression As Byte
    Public Property PerformanceTestDate As Date = SPIBase.DBDateZero
    Public ReadOnly Property Latency As Single
    Public ReadOnly Property BestBytesPerMS As Single

    Public ReadOnly Property AgentConfigId As Guid
    Public ReadOnly Property DestinationConfigId As Guid
    Public ReadOnly Property ServiceConfigId As Guid

    ''' <summary>
    ''' Bytes per millisecond; LimitMbps is derived from this same value in the constructor, so both
    ''' are assigned together.
    ''' </summary>
    Public ReadOnly Property LimitBytesPerMS As Double
    Public ReadOnly Property LimitPercentOfNet As Double
    Public ReadOnly Property LimitMbps As Double
    ''' <summary>
    ''' Scales the stored fraction to a percentage, e.g. a LimitPercentOfNet of 0.25 reads as 25.
    ''' </summary>
    Public ReadOnly Property LimitPercent As Double
        Get
            Return LimitPercentOfNet * 100
        End Get
    End Property

    ''' <summary>
    ''' Holds the timeout from the config or connection row; zero means defer to the computer-wide
    ''' timeout. For example, a row value of 0 with a computer timeout of 60 makes TimeoutSeconds
    ''' return 60.
    ''' </summary>
    Private m_ConnectionTimeoutSeconds As Integer = 0   ' 0 if not set
    Public ReadOnly Property TimeoutSeconds As Integer
        Get
            If m_ConnectionTimeoutSeconds <> 0 Then
                Return m_ConnectionTimeoutSeconds
            Else
                Return m_ComputerConfig.TimeoutSeconds
            End If
        End Get
    End Property

    ''' <summary>
    ''' Combines the numeric binding type with the resolved port, so a port of 0 and an explicit
    ''' default port give the same key; e.g. a binding with enum value 2 on port 8080 yields
    ''' "2|8080".
    ''' </summary>
    Public ReadOnly Property Key As String
        Get
            Return String.Format("{0}|{1}", CInt(BindingType), PortResolved)
        End Get
    End Property


    '------------------ End of ConnectionConfig Properties ------------------------------------------

    Public Property AgentConfigFlags As MFTEnums.AgentConfig_Flags  ' Property needed for agent config updates
    Public ReadOnly Property AnnounceDiscovery As Boolean
        Get
            ' The And leaves the flag's value or zero, and converting that to Boolean gives True
            ' only when the flag bit is set; the two properties below work the same way.
            Return AgentConfigFlags And MFTEnums.AgentConfig_Flags.AnnounceDiscovery
        End Get
    End Property
    Public ReadOnly Property UseForConfiguration As Boolean
        Get
            Return AgentConfigFlags And MFTEnums.AgentConfig_Flags.UseForConfiguration
        End Get
    End Property
    Public ReadOnly Property OmitAsDefaultConnection As Boolean
        Get
            Return AgentConfigFlags And MFTEnums.AgentConfig_Flags.OmitAsDefaultConnection
        End Get
    End Property
    ''' <summary>
    ''' Gates turning on the configuration flag so that at most one connection in ListenPorts holds
    ''' it. It returns True if this connection already has it. It returns False when the list is
    ''' missing or when another entry, compared by reference, has the flag.
    ''' </summary>
    Public ReadOnly Property EnableUseForConfiguration As Boolean
        Get
            If UseForConfiguration Then Return True

            ' Only allow one outbound connection at a time to be used for configuration
            If m_ComputerConfig.ListenPorts Is Nothing Then
                Return False
            End If

            For Each Connection In m_ComputerConfig.ListenPorts
                If Connection IsNot Me AndAlso Connection.UseForConfiguration Then
                    Return False
                End If
            Next
            Return True
        End Get
    End Property
    Public ReadOnly Property IsUdp As Boolean
        Get
            Return BindingType = MFTEnums.BindingTypes.SOAP_UDP
        End Get
    End Property

    Public ReadOnly Property IsNetTcp As Boolean
        Get
            Return BindingType = MFTEnums.BindingTypes.NetTcp
        End Get
    End Property

    Public ReadOnly Property IsWSDualHttp As Boolean
        Get
            Return BindingType = MFTEnums.BindingTypes.WSDualHttp
        End Get
    End Property
    Public ReadOnly Property BindingType As MFTEnums.BindingTypes
    ''' <summary>
    ''' Several binding variants collapse to one transport label; SOAP_UDP and any unlisted value
    ''' fall to the "not set" text.
    ''' </summary>
    Public ReadOnly Property BindingTypeShortName As String
        Get
            Select Case BindingType
                Case MFTEnums.BindingTypes.NetTcp, MFTEnums.BindingTypes.NetTcpMetadata, MFTEnums.BindingTypes.NetTcpMetadataRid
                    Return "TCP"
                Case MFTEnums.BindingTypes.WSHttp, MFTEnums.BindingTypes.WSHttpMetadata, MFTEnums.BindingTypes.WSDualHttp, MFTEnums.BindingTypes.WSHttpMetadataRid, MFTEnums.BindingTypes.WSHttpSoap_MetadataNotifyRid, MFTEnums.BindingTypes.WSDualHttp_MetadataNotifyRid
                    Return "HTTP"
                Case MFTEnums.BindingTypes.WSHttpS, MFTEnums.BindingTypes.WSHttpsMetadata
                    Return "HTTPS"
                Case MFTEnums.BindingTypes.NamedPipes
                    Return "Named Pipes"
                Case MFTEnums.BindingTypes.NetMsmq
                    Return "MSMQ"
                Case Else
                    Return "Binding Type Not Set"
            End Select
        End Get
    End Property

    Public ReadOnly Property AccessName As String
    Public ReadOnly Property Port As Integer
    Public ReadOnly Property PortResolved As Integer
        Get
            ' A stored port of 0 means "use the default": NetTcp takes the computer's default TCP
            ' port, and every other binding, including HTTPS and UDP, takes 80.
            Dim LPort As Integer = Port
            If LPort = 0 Then
                If IsNetTcp Then
                    LPort = m_ComputerConfig.clsSPIComConfig.DefaultTCPPort
                Else
                    LPort = 80 ' Default port of HTTP/HTTPs
                End If
            End If
            Return LPort
        End Get
    End Property

    Public ReadOnly Property EncryptionType As MFTEnums.EncryptionTypes
    Public ReadOnly Property EncryptionTypeResolved As MFTEnums.EncryptionTypes
        Get
            ' NotSet is swapped for the shared default at read time, so the stored EncryptionType
            ' keeps the raw row value.
            Dim LEncryptionType = EncryptionType
            If LEncryptionType = MFTEnums.EncryptionTypes.NotSet Then
                LEncryptionType = ConnectionConfig.DefaultEncryptionType
            End If
            Return LEncryptionType
        End Get
    End Property

    ''' <summary>
    ''' Builds the scheme-specific base address from the binding type. An empty host means the
    ''' uppercase local computer name. Named pipes always use the local computer name and ignore the
    ''' host passed in, MSMQ carries no port, and an unlisted binding returns Nothing.
    ''' </summary>
    Private Function BaseUri(Optional ByVal BaseAddr As String = "") As Uri
        Dim BaseAddress As Uri = Nothing

        If Len(BaseAddr) = 0 Then
            BaseAddr = MachineName.LocalMachine.ComputerNameUpper
        End If

        Select Case BindingType
            Case MFTEnums.BindingTypes.NetTcp, MFTEnums.BindingTypes.NetTcpMetadata, MFTEnums.BindingTypes.NetTcpMetadataRid
                BaseAddress = New Uri(String.Format("net.tcp://{0}:{1}", BaseAddr, PortResolved))
            Case MFTEnums.BindingTypes.WSHttp, MFTEnums.BindingTypes.WSHttpMetadata, MFTEnums.BindingTypes.WSDualHttp, MFTEnums.BindingTypes.WSHttpMetadataRid, MFTEnums.BindingTypes.WSHttpSoap_MetadataNotifyRid, MFTEnums.BindingTypes.WSDualHttp_MetadataNotifyRid
                BaseAddress = New Uri(String.Format("http://{0}:{1}", BaseAddr, PortResolved))
            Case MFTEnums.BindingTypes.WSHttpS, MFTEnums.BindingTypes.WSHttpsMetadata
                BaseAddress = New Uri(String.Format("https://{0}:{1}", BaseAddr, PortResolved))

            Case MFTEnums.BindingTypes.NamedPipes
                BaseAddress = New Uri(String.Format("net.pipe://{0}", MachineName.LocalMachine.ComputerName))
            Case MFTEnums.BindingTypes.NetMsmq
                BaseAddress = New Uri(String.Format("net.msmq://{0}", BaseAddr))
            Case MFTEnums.BindingTypes.SOAP_UDP
                BaseAddress = New Uri(String.Format("soap.udp://{0}:{1}", BaseAddr, PortResolved))
            Case Else
        End Select
        Return BaseAddress
    End Function

    Public Function BaseAddrList() As List(Of Uri)
        '
        ' Based on Adapter configuration, return the list of addresses that we should listen on.
        ' If SPI Data.ini C_UseAllAdapters is set the use all adapters otherwise
        ' return the addresses for selected adapters from SPIConfig
        '
        Dim addrList As New List(Of Uri)

        ' Using all adapters, or a named-pipe binding that is machine-local anyway, needs only the
        ' single computer-name address.
        If (m_ComputerConfig.clsSPIComConfig.UseAllAdapters) OrElse (BindingType = MFTEnums.BindingTypes.NamedPipes) Then
            addrList.Add(BaseUri())
        Else
            Dim AllAdapters() As Net.NetworkInformation.NetworkInterface = Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()
            Dim DistinctAdapterList As List(Of NetAdapterConfig) = m_ComputerConfig.clsSPIComConfig.ListenAdapterList

            Dim Adapter As NetAdapterConfig

            ' Tracks adapter ids already handled so that an adapter selected twice in the config
            ' yields one address; configured adapters with no matching system interface are
            ' skipped.
            Dim distinctHash As New HashSet(Of String)
            For Each Adapter In DistinctAdapterList

                Dim matchingAdapter = (From d In AllAdapters Where d.Id = Adapter.AdapterId Select d).FirstOrDefault()

                If matchingAdapter IsNot Nothing AndAlso Not distinctHash.Contains(matchingAdapter.Id) Then
                    distinctHash.Add(matchingAdapter.Id)
                    Dim LogV As New StringBuilder(4096)
                    LogV.AppendFormat("BaseAddrList AdapterId={0}", Adapter.AdapterId)
                    Dim IPs As Net.NetworkInformation.UnicastIPAddressInformationCollection = matchingAdapter.GetIPProperties.UnicastAddresses
                    Dim IPv4Addr As String = ""
                    Dim SelectedAddr As String = ""
                    For Each LipInfo As Net.NetworkInformation.UnicastIPAddressInformation In IPs
                        Dim IPAddr As String = LipInfo.Address.ToString
                        ' IPv6 text contains colons and must be bracketed before it can serve as a
                        ' URI host with a port.
                        If IPAddr.Contains(":") Then
                            IPAddr = "[" & IPAddr & "]"
                        Else
                            IPv4Addr = IPAddr
                        End If


                        LogV.Append(Environment.NewLine)
                        LogV.AppendFormat("IP Address={0}", IPAddr)

                        ' The loop leaves SelectedAddr at the last address seen and IPv4Addr at
                        ' the last IPv4 one.
                        SelectedAddr = IPAddr
                    Next

                    If Len(SelectedAddr) > 0 Then
                        If Len(IPv4Addr) > 0 Then
                            SelectedAddr = IPv4Addr
                        End If
                        addrList.Add(BaseUri(SelectedAddr))

                        LogV.Append(Environment.NewLine)
                        LogV.AppendFormat("Returning IP Address={0}", SelectedAddr)
                    End If
                    If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg(LogV.ToString, True, True)
                End If
            Next
        End If
        Return addrList
    End Function


    Friend Sub New(ComputerConfig As ComputerConfig,
                   ByVal AgentConfigRow As DBAgentConfig.AgentConfigsRow,
                   Optional ByVal AgentConnection As DBAgentConfig.AgentConnectionsRow = Nothing)

        m_ComputerConfig = ComputerConfig
        ' The agent config row sets every field first, including defaults for the routing and
        ' performance values that only a connection row can supply.
        With AgentConfigRow
            If Len(.AccessName) = 0 Then
                AccessName = ComputerConfig.ComputerName
            Else
                AccessName = .AccessName
            End If

            AgentConfigId = .AgentConfigId
            DestinationConfigId = .AgentConfigId
            ServiceConfigId = .ServiceConfigId
            LimitBytesPerMS = .LimitBytesPerMS
            LimitPercentOfNet = .LimitPercentOfNet
            ' Converts bytes per millisecond to megabits per second: 125 bytes/ms × 8 / 1000 = 1
            ' Mbps.
            LimitMbps = .LimitBytesPerMS * 8 / 1000
            m_ConnectionTimeoutSeconds = .TimeoutSeconds

            AgentConfigFlags = .Flags
            BindingType = .BindingType
            Port = .PortNumber
            EncryptionType = .EncryptionType

            ' Some default connection settings that can be updated with database entry
            RouteServiceConfigId = .ServiceConfigId
            Priority = 100
            Compression = 0
            Latency = 0
            BestBytesPerMS = 0
        End With

        If AgentConnection IsNot Nothing Then
            With AgentConnection
                ' An empty access name in the connection row keeps the one chosen from the agent
                ' config row.
                If Len(.AccessName) > 0 Then
                    AccessName = .AccessName
                End If
                LimitBytesPerMS = .LimitBytesPerMS
                LimitPercentOfNet = .LimitPercentOfNet
                LimitMbps = .LimitBytesPerMS * 8 / 1000
                m_ConnectionTimeoutSeconds = .TimeoutSeconds


                NeedRoutingService = .RouteServiceConfigId <> .DestServiceConfigId
                RouteServiceConfigId = .RouteServiceConfigId
                Priority = .Priority
                Compression = .Compression
                Latency = .Latency
                BestBytesPerMS = .BestBytesPerMS
            End With
        End If

        ' This step runs after both rows so it has the final say. When the target is this machine,
        ' an explicit agent access name is kept only for NetTcp or WSDualHttp; otherwise the local
        ' computer name replaces any name set above, including one from the connection row.
        If m_ComputerConfig.ComputerNameUpper = MachineName.LocalMachine.ComputerNameUpper Then
            ' If there is a special local connection for configuration, use it
            If Len(AgentConfigRow.AccessName) > 0 AndAlso (BindingType = MFTEnums.BindingTypes.NetTcp OrElse BindingType = MFTEnums.BindingTypes.WSDualHttp) Then
                AccessName = AgentConfigRow.AccessName
            Else
                AccessName = MachineName.LocalMachine.ComputerName ' localhost may be invalid in a DNS setting
            End If
        End If
        ' Logged last because ToString reads every property assigned above.
        If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg("New: " & Me.ToString, True, True)
    End Sub
    Public Overrides Function ToString() As String
        Dim BaseAddr As String
        ' If BaseUri throws while building the URI, or returns Nothing so that calling ToString on
        ' it throws, the catch substitutes a message text.
        Try
            BaseAddr = BaseUri().ToString
        Catch ex As Exception
            BaseAddr = SPI_Msg(5739)
        End Try
        Dim LogV As New StringBuilder(8000)
        LogV.AppendFormat("OutboundConnection BindingType={0}, AccessName={1}, Port={2}, PortResolved={3}{4}" &
                            "EncryptionType={5}, BaseURI={6}",
                            BindingType, AccessName, Port, PortResolved, Environment.NewLine,
                            EncryptionType.ToString, BaseAddr)
        LogV.Append(Environment.NewLine)
        LogV.AppendFormat("    RouteServiceConfigId={0}, LimitMbps={1:n1}, LimitPercent={2:n0}, TimeoutSeconds={3:n0}",
                            RouteServiceConfigId, LimitMbps, LimitPercent, TimeoutSeconds)
        LogV.Append(Environment.NewLine)
        LogV.AppendFormat("    BestBytesPerMS={0:n0}, Compression={1}, Latency={2:n2}, PerformanceTestDate={3}, Priority={4:n0}",
                            BestBytesPerMS, Compression, Latency, PerformanceTestDate, Priority)
        LogV.Append(Environment.NewLine)

        ' Repeats the limit and timeout values alongside the ids and flags so this line can be
        ' read on its own.
        LogV.AppendFormat("    AgentConfigId={0}, ServiceConfigId={1}{2}" &
                            "    LimitMbps={3:n1}, LimitPercent={4:n0}, TimeoutSeconds={5:n0}, Flags={6}",
                            AgentConfigId, ServiceConfigId, Environment.NewLine,
                            LimitMbps, LimitPercent, TimeoutSeconds, AgentConfigFlags)
        Return LogV.ToString

    End Function

    Public ReadOnly Property ListDisplay As String
        Get
            ' An empty access name shows a fixed message. Named pipes show no port. Other bindings
            ' show the resolved port and the short name for the stored, unresolved EncryptionType.
            If Len(AccessName) = 0 Then
                Return SPI_Msg(4859)
            ElseIf BindingType = MFTEnums.BindingTypes.NamedPipes Then
                Return String.Format(SPI_Msg(4860), AccessName, BindingTypeShortName)
            Else
                Dim EncShortName As String = ConnectionConfig.EncryptionShortName(EncryptionType)
                Return String.Format("{0}, {1} Port={2} {3} ", AccessName, BindingTypeShortName, PortResolved, EncShortName)
            End If
        End Get
    End Property


End Class
