Imports System.IO
Imports System.Net.NetworkInformation
Imports System.Net.Sockets
Imports System.ServiceModel
Imports System.ServiceModel.Channels
Imports System.ServiceModel.Security
Imports Xunit

''' <summary>Import and merge, delete, WCF bindings, adapters and addresses, checks, the remote view.</summary>
Public Class ImportDeleteAndNetworkTests

    ''' <summary>
    ''' A configuration in a folder of its own with the servers named, exported by CloneDBtoXML for
    ''' this computer and those servers (signed XML).
    ''' </summary>
    Private Shared Function ExportOfNewFolder(Servers As String(), Optional Prepare As Action(Of SPIComConfig) = Nothing) As String
        ' Each export is built in a folder of its own, so the servers created here never reach the
        ' configuration under test.
        Dim Source = StartConfig(NewFolder())
        For Each Name In Servers
            Source.FindOrCreateServiceConfig(Name, "", AgentConfig_Flags.RunService, BindingTypes.NetTcp, EncryptionTypes.None)
        Next
        ' Prepare runs after the named servers exist and before the export, so it can change or
        ' extend any of them.
        If Prepare IsNot Nothing Then Prepare(Source)
        ' LocalName is upper-cased to match the other names, so this computer is always among the
        ' exported servers.
        Dim Names As New HashSet(Of String)(Servers) From {LocalName.ToUpperInvariant}
        Return Source.CloneDBtoXML("REG1", "REG2", Names)
    End Function

    Private Shared Function Local(Config As SPIComConfig) As ServiceConfig
        ' This uses the same lookup-or-create call as for the named servers, so repeated calls
        ' give the same service row for this computer.
        Return Config.FindOrCreateServiceConfig(LocalName, "", AgentConfig_Flags.RunService, BindingTypes.NetTcp, EncryptionTypes.None)
    End Function

    ' Import and merge
    <Fact>
    Public Sub ImportedExportGivesItsServersAgentsAndConnectionsOnceAndIsSaved()
        Dim Xml = ExportOfNewFolder({"SERVER1"})
        Dim Exported = ReadExport(Xml)
        Dim Folder = NewFolder()
        Dim Config = StartConfig(Folder)
        ' The same export is imported twice. The Single lookup below fails if the second import
        ' added a duplicate SERVER1.
        Config.ReplaceDataset(ReadExport(Xml))
        Config.ReplaceDataset(ReadExport(Xml))

        Dim Server = Config.ServiceConfigList().Single(Function(s) s.ComputerNameUpper = "SERVER1")
        ' The imported server keeps the id it had in the export; no new id is issued for it.
        Assert.Equal(Exported.ServiceConfigs.Single(Function(s) s.ComputerName = "SERVER1").ServiceConfigId, Server.ServiceConfigId)
        Config.WriteXMLDatabase()
        Dim Saved = ReadFile(Folder)
        ' The id sets are sorted before comparing, so the saved file must hold exactly the
        ' exported rows, in any order.
        Assert.Equal(Exported.ServiceConfigs.Select(Function(s) s.ServiceConfigId).OrderBy(Function(g) g), Saved.ServiceConfigs.Select(Function(s) s.ServiceConfigId).OrderBy(Function(g) g))
        Assert.Equal(Exported.AgentConfigs.Select(Function(a) a.AgentConfigId).OrderBy(Function(g) g), Saved.AgentConfigs.Select(Function(a) a.AgentConfigId).OrderBy(Function(g) g))
        Assert.Equal(Exported.AgentConnections.Select(Function(c) c.ConnectionId).OrderBy(Function(g) g), Saved.AgentConnections.Select(Function(c) c.ConnectionId).OrderBy(Function(g) g))
        Assert.Contains(Saved.AgentConnections, Function(c) c.DestServiceConfigId = Server.ServiceConfigId)
    End Sub

    <Fact>
    Public Sub UpdateBringsThisComputersConfigurationAgentOnce()
        ' In the source configuration, this computer gets one extra connection marked for
        ' configuration. That agent is the one found as Flagged.
        Dim Xml = ExportOfNewFolder({"SERVER1"}, Sub(Source) Local(Source).AddConnection().UseForConfiguration = True)
        Dim Exported = ReadExport(Xml)
        Dim Flagged = Exported.AgentConfigs.Single(Function(a) (a.Flags And AgentConfig_Flags.UseForConfiguration) <> 0)
        Dim Folder = NewFolder()
        Dim Config = StartConfig(Folder)
        Dim LocalId = Local(Config).ServiceConfigId
        ' This count is taken before any update, so the check after two updates shows the agent
        ' arrived only once.
        Dim AgentsBefore = Config.CloneConfigDataset().AgentConfigs.Count

        Dim NewItems As List(Of String) = Nothing
        ' The first update returns True and reports no new items. The second call, through the
        ' other overload, must also succeed without adding anything.
        Assert.True(Config.UpdateConfiguration(ReadExport(Xml), True, NewItems))
        Assert.Empty(NewItems)
        Assert.True(Config.UpdateConfiguration(ReadExport(Xml), NewItems))
        Config.WriteXMLDatabase()

        ' Only the agent marked for configuration comes over, under this computer, imported
        ' (flag 8 set, 16 cleared), with the connection routed to it.
        Dim Saved = ReadFile(Folder)
        Dim Agent = Saved.AgentConfigs.FindByAgentConfigId(Flagged.AgentConfigId)
        Assert.Equal(LocalId, Agent.ServiceConfigId)
        ' Worked example: if the exported flags were 17 (16 + 1), the expected value is (17 Or 8)
        ' And Not 16, which is 9.
        Assert.Equal((Flagged.Flags Or 8) And Not 16, Agent.Flags)
        ' Two updates ran, yet the count grows by exactly one.
        Assert.Equal(AgentsBefore + 1, Config.CloneConfigDataset().AgentConfigs.Count)
        Dim Routed = Assert.Single(Saved.AgentConnections.Where(Function(c) c.RouteAgentConfigId = Agent.AgentConfigId))
        Assert.Equal(LocalId, Routed.SourceServiceConfigId)
        Assert.Equal(LocalId, Routed.DestServiceConfigId)

        ' An update that does not hold this computer merges nothing.
        Dim Others = ReadExport(Xml)
        ' With this computer's row removed, the update must return False and report no new items.
        Others.ServiceConfigs.Single(Function(s) s.ComputerName = LocalName).Delete()
        Others.AcceptChanges()
        Assert.False(Config.UpdateConfiguration(Others, True, NewItems))
        Assert.Empty(NewItems)
    End Sub

    <Fact>
    Public Sub MergedDatabaseUpdateBringsItsServersOnce()
        Dim Xml = ExportOfNewFolder({"SERVER1"})
        Dim DbId = Guid.NewGuid
        ' The update as a server's database sends it: its rows carry that database's GUID.
        Dim FromDatabase = Function()
                               Dim db = ReadExport(Xml)
                               db.SourceDatabases(0).DBGUID = DbId
                               db.AcceptChanges()
                               Return db
                           End Function
        Dim Config = StartConfig(NewFolder())
        Assert.True(Config.MergeConfiguration(FromDatabase(), "SERVERHOST"))
        ' The second merge's result is ignored. The Single at the next check fails if it
        ' duplicated SERVER1.
        Config.MergeConfiguration(FromDatabase(), "SERVERHOST")
        Dim Merged = Config.CloneConfigDataset()
        Dim Server = Assert.Single(Merged.ServiceConfigs.Where(Function(s) s.ComputerName = "SERVER1"))
        ' The merged server keeps the GUID of the database that sent it.
        Assert.Equal(DbId, Server.DBGUID)
        ' SERVER1 ends with as many agents as it had in the export, so the repeated merge added
        ' none.
        Assert.Equal(ReadExport(Xml).AgentConfigs.Where(Function(a) a.ServiceConfigId = Server.ServiceConfigId).Count, Merged.AgentConfigs.Where(Function(a) a.ServiceConfigId = Server.ServiceConfigId).Count)
    End Sub

    <Fact>
    Public Sub MergedNewServerBringsItsOwnConnections()
        ' The update holds only computers unknown here, and SERVER1 has a connection of its own.
        Dim Update = ReadExport(ExportOfNewFolder({"SERVER1"}))
        ' A new GUID makes the update come from another database. Removing this computer leaves
        ' only SERVER1 and SERVER2, both unknown to the receiving configuration.
        Update.SourceDatabases(0).DBGUID = Guid.NewGuid
        Update.ServiceConfigs.Single(Function(s) s.ComputerName = LocalName).Delete()
        Update.AcceptChanges()
        Dim Server = Update.ServiceConfigs.Single(Function(s) s.ComputerName = "SERVER1")
        ' The added connection uses SERVER1 as its source, destination and route, and uses one of
        ' SERVER1's own agents.
        Dim Own = Update.AgentConnections.AddAgentConnectionsRow(Guid.NewGuid, Server, Server, Server, Update.AgentConfigs.First(Function(a) a.ServiceConfigId = Server.ServiceConfigId), "SERVER1", 1, 0, SPIBase.DBDateZero, 0, 0, 0, 1, 30, "", 1, Date.UtcNow)
        Update.AcceptChanges()

        Dim Config = StartConfig(NewFolder())
        Assert.True(Config.MergeConfiguration(Update, "SERVERHOST"))
        ' The connection is looked up by its id, so it must come through the merge with that id
        ' unchanged.
        Assert.NotNull(Config.CloneConfigDataset().AgentConnections.FindByConnectionId(Own.ConnectionId))
    End Sub

    <Fact>
    Public Sub UpdateOfThisComputerTakesOnlyItsVersionUpdateFlags()
        Const Mask = Server_ServiceConfigsFlags.VersionUpdateDisabled Or Server_ServiceConfigsFlags.VersionUpdateSuccess
        Dim Update = ReadExport(ExportOfNewFolder({"SERVER1"}))
        Update.SourceDatabases(0).DBGUID = Guid.NewGuid
        Dim Theirs = Update.ServiceConfigs.Single(Function(s) s.ComputerName = LocalName)
        ' The update's row for this computer is dated a day ahead. It carries one version-update
        ' flag plus TraceIO.
        Theirs.AlterDate = Date.UtcNow.AddDays(1)
        Theirs.Flags = Server_ServiceConfigsFlags.VersionUpdateDisabled Or Server_ServiceConfigsFlags.TraceIO
        Update.AcceptChanges()

        Dim Config = StartConfig(NewFolder())
        Dim Mine = Local(Config)
        Mine.Flags = Server_ServiceConfigsFlags.VersionUpdateSuccess Or Server_ServiceConfigsFlags.DiscoverOtherServices
        Config.MergeConfiguration(Update, "SERVERHOST")
        Dim Merged = Config.CloneConfigDataset().ServiceConfigs.Single(Function(s) s.ServiceConfigId = Mine.ServiceConfigId)
        ' Theirs is Disabled|TraceIO and mine is Success|DiscoverOtherServices. The result is
        ' Disabled|DiscoverOtherServices: the version-update bits come from the update, and every
        ' other bit stays as it was here.
        Assert.Equal(Server_ServiceConfigsFlags.VersionUpdateDisabled Or Server_ServiceConfigsFlags.DiscoverOtherServices, CType(Merged.Flags, Server_ServiceConfigsFlags))
    End Sub

    <Fact>
    Public Sub MergeIsRefusedOnAHubWithUserConfigurationAndWithoutADatabase()
        Dim Xml = ExportOfNewFolder({"SERVER1"})
        ' The update as a server's database sends it: its rows carry that database's GUID.
        Dim FromDatabase = Function()
                               Dim db = ReadExport(Xml)
                               db.SourceDatabases(0).DBGUID = Guid.NewGuid
                               db.AcceptChanges()
                               Return db
                           End Function

        ' On a Hub product, merging returns False and leaves SERVER1 out.
        Dim Hub = StartConfig(NewFolder(), SPIBase.ProductIds.Hub)
        Assert.False(Hub.MergeConfiguration(FromDatabase(), "SERVERHOST"))
        Assert.DoesNotContain(Hub.CloneConfigDataset().ServiceConfigs, Function(s) s.ComputerName = "SERVER1")

        Dim Config = StartConfig(NewFolder())
        Dim Mine = Local(Config)
        ' The two flag enums describe the same column, so the dataset's value is cast to the type
        ' the service row exposes.
        Mine.Flags = Mine.Flags Or CType(DBAgentConfig.ServiceConfigFlags.UserConfigEnabled, Server_ServiceConfigsFlags)
        ' An update from another database is refused with an exception carrying message 6961.
        Dim Refused = Assert.Throws(Of SPIException)(Sub() Config.MergeConfiguration(FromDatabase(), "SERVERHOST"))
        Assert.Equal(SPI_Msg(6961), Refused.Message)
        ' The export with its source GUID unchanged is refused by returning False rather than
        ' throwing, and SERVER1 still does not appear.
        Assert.False(Config.MergeConfiguration(ReadExport(Xml), "SERVERHOST"))
        Assert.DoesNotContain(Config.CloneConfigDataset().ServiceConfigs, Function(s) s.ComputerName = "SERVER1")
    End Sub

    ' Delete
    <Fact>
    Public Sub DeletedServerIsGoneFromMemoryAndFile()
        Dim Folder = NewFolder()
        Dim Config = StartConfig(Folder)
        Dim Server = Config.FindOrCreateServiceConfig("SERVER1", "", AgentConfig_Flags.RunService, BindingTypes.NetTcp, EncryptionTypes.None)
        ' SERVER2 stays, proving the delete touches only the one server.
        Dim Other = Config.FindOrCreateServiceConfig("SERVER2", "", AgentConfig_Flags.RunService, BindingTypes.NetTcp, EncryptionTypes.None)
        Dim Id = Server.ServiceConfigId
        ' No explicit write follows, so the file checks below show that deleting saves at once.
        Config.DeleteServiceConfig(Id)

        Assert.DoesNotContain(Server, Config.ServiceConfigList())
        Dim Saved = ReadFile(Folder)
        ' The server's agents and the connections pointing at it are gone from the file as well.
        Assert.Null(Saved.ServiceConfigs.FindByServiceConfigId(Id))
        Assert.DoesNotContain(Saved.AgentConfigs, Function(a) a.ServiceConfigId = Id)
        Assert.DoesNotContain(Saved.AgentConnections, Function(c) c.DestServiceConfigId = Id)
        Assert.NotNull(Saved.ServiceConfigs.FindByServiceConfigId(Other.ServiceConfigId))

        Dim Written = File.ReadAllText(ConfigFile(Folder))
        ' Deleting an id that is not present leaves the file text exactly as it was.
        Config.DeleteServiceConfig(Guid.NewGuid)
        Assert.Equal(Written, File.ReadAllText(ConfigFile(Folder)))
        ' Recreating SERVER1 issues a new id; the deleted one is not reused.
        Assert.NotEqual(Id, Config.FindOrCreateServiceConfig("SERVER1", "", AgentConfig_Flags.RunService, BindingTypes.NetTcp, EncryptionTypes.None).ServiceConfigId)
    End Sub

    <Fact>
    Public Sub DeletedDatabaseStartsAfresh()
        Dim Folder = NewFolder()
        Dim Config = StartConfig(Folder)
        Dim OldLocalId = Local(Config).ServiceConfigId
        Config.FindOrCreateServiceConfig("SERVER1", "", AgentConfig_Flags.RunService, BindingTypes.NetTcp, EncryptionTypes.None)
        ' The file is written first, so the delete has a file to remove.
        Config.WriteXMLDatabase()

        Config.DeleteXMLDatabase(cSPI)
        Assert.False(File.Exists(ConfigFile(Folder)))
        Assert.Empty(Config.ServiceConfigList())

        ' Starting again from the same path gives only this computer's row, under a new id, and
        ' that row is already in the file.
        Config.InitServiceConfig(ConfigFile(Folder))
        Dim Fresh = Assert.Single(Config.ServiceConfigList())
        Assert.Equal(LocalName, Fresh.ComputerName)
        Assert.NotEqual(OldLocalId, Fresh.ServiceConfigId)
        Assert.Equal({Fresh.ServiceConfigId}, ReadFile(Folder).ServiceConfigs.Select(Function(s) s.ServiceConfigId))
    End Sub

    ' WCF bindings (NetTcp, its MTOM variant, WSDualHttp and NetTcpContext cannot be built
    ' under Mono, whose WCF lacks parts of them; see the README).
    <Fact>
    Public Sub EachHandledBindingTypeGetsItsBinding()
        Dim Config = StartConfig(NewFolder())

        Dim Pipe = Assert.IsType(Of NetNamedPipeBinding)(Config.CreateBinding(BindingTypes.NamedPipe))
        ' The pool is 50 × 65536 = 3276800 bytes. The received-message size stays at 65536.
        Assert.Equal(65536L * 50, Pipe.MaxBufferPoolSize)
        Assert.Equal(65536, Pipe.MaxBufferSize)
        Assert.Equal(500, Pipe.MaxConnections)
        Assert.Equal(TimeSpan.FromSeconds(ConnectionConfig.DefaultTimeoutSeconds), Pipe.SendTimeout)
        Assert.Equal(NetNamedPipeSecurityMode.None, Pipe.Security.Mode)

        Dim Basic = Assert.IsType(Of BasicHttpBinding)(Config.CreateBinding(BindingTypes.BasicHttp, EncryptionTypes.NoEncryption))
        ' BasicHttp gets a pool of 3 × 65536 = 196608 bytes and MTOM encoding.
        Assert.Equal(65536L * 3, Basic.MaxBufferPoolSize)
        Assert.Equal(WSMessageEncoding.Mtom, Basic.MessageEncoding)
        Assert.Equal(BasicHttpSecurityMode.None, Basic.Security.Mode)

        ' The third argument is the size, and False is passed as the fourth; the chosen suite must
        ' appear as the message algorithm.
        Dim WS = Assert.IsType(Of WSHttpBinding)(Config.CreateBinding(BindingTypes.WSHttp, EncryptionTypes.Basic256_SHA256, 65536, False))
        Assert.Equal(SecurityMode.Message, WS.Security.Mode)
        Assert.Same(SecurityAlgorithmSuite.Basic256Sha256, WS.Security.Message.AlgorithmSuite)
        Assert.True(WS.ReliableSession.Enabled)
        Assert.False(WS.ReliableSession.Ordered)

        ' With a size of 1000, the pool is 3 × 1000 = 3000 and the received size is 1000, with no
        ' floor raising either value.
        Dim Msmq = Assert.IsType(Of NetMsmqBinding)(Config.CreateBinding(BindingTypes.NetMsmq, EncryptionTypes.TripleDES_SHA, 1000))
        Assert.Equal(NetMsmqSecurityMode.Message, Msmq.Security.Mode)
        Assert.Same(SecurityAlgorithmSuite.TripleDes, Msmq.Security.Message.AlgorithmSuite)
        Assert.Equal(3000L, Msmq.MaxBufferPoolSize)
        Assert.Equal(1000L, Msmq.MaxReceivedMessageSize)

        Assert.Equal(WSMessageEncoding.Mtom, Assert.IsType(Of WS2007HttpBinding)(Config.CreateBinding(BindingTypes.WS2007HttpBinding)).MessageEncoding)
        Assert.Equal(WSMessageEncoding.Mtom, Assert.IsType(Of WS2007FederationHttpBinding)(Config.CreateBinding(BindingTypes.WS2007FederationHttpBinding)).MessageEncoding)
        Assert.Equal(WSMessageEncoding.Mtom, Assert.IsType(Of WSFederationHttpBinding)(Config.CreateBinding(BindingTypes.WSFederationHttpBinding)).MessageEncoding)

        ' The size 8192 sets both the encoder's name table quota and the transport's received
        ' size.
        Dim Udp = Assert.IsType(Of CustomBinding)(Config.CreateBinding(BindingTypes.Udp, EncryptionTypes.None, 8192))
        Assert.Equal(8192, Udp.Elements.Find(Of BinaryMessageEncodingBindingElement)().ReaderQuotas.MaxNameTableCharCount)
        Assert.Equal(8192L, Udp.Elements.Find(Of TransportBindingElement)().MaxReceivedMessageSize)
        Assert.Equal("soap.udp", Udp.Scheme)

        ' WebHttp gets no binding at all.
        Assert.Null(Config.CreateBinding(BindingTypes.WebHttp))
    End Sub

    <Fact>
    Public Sub BindingTimeoutsAreClampedSizesFloredAndEncryptionDefaulted()
        Dim Config = StartConfig(NewFolder())
        ' A 10-second timeout rises to 15. A size of 4096 would give a pool of 3 × 4096 = 12288,
        ' which is raised to 524288, the same figure as DefaultMaxBuffSize.
        Dim Small = DirectCast(Config.CreateBinding(BindingTypes.NamedPipe, EncryptionTypes.None, 4096, True, 10), NetNamedPipeBinding)
        Assert.Equal(TimeSpan.FromSeconds(15), Small.SendTimeout)
        Assert.Equal(512L * 1024, Small.MaxBufferPoolSize)
        Assert.Equal(4096, Small.ReaderQuotas.MaxArrayLength)
        ' A 600-second timeout falls to 300, and a size of 0 gives the 65536 default for received
        ' messages.
        Dim Large = DirectCast(Config.CreateBinding(BindingTypes.NamedPipe, EncryptionTypes.None, 0, True, 600), NetNamedPipeBinding)
        Assert.Equal(TimeSpan.FromSeconds(300), Large.SendTimeout)
        Assert.Equal(65536L, Large.MaxReceivedMessageSize)

        ' No encryption asked: the default (Windows, transport only) has no message security.
        Assert.Equal(SecurityMode.None, DirectCast(Config.CreateBinding(BindingTypes.WSHttp), WSHttpBinding).Security.Mode)
        ' A type without a suite of its own falls back to Basic256.
        Assert.Same(SecurityAlgorithmSuite.Basic256, DirectCast(Config.CreateBinding(BindingTypes.WSHttp, EncryptionTypes.TLS), WSHttpBinding).Security.Message.AlgorithmSuite)
    End Sub

    <Fact>
    Public Sub UpdateBindingTunesOnlyNetTcpCustomBindings()
        Dim Config = StartConfig(NewFolder())
        Dim Tuned As New CustomBinding(New ReliableSessionBindingElement(), New BinaryMessageEncodingBindingElement(), New TcpTransportBindingElement())
        ' The address given becomes the TCP connection pool's group name.
        Config.UpdateBinding(Tuned, BindingTypes.NetTcp, "net.tcp://SERVER1:9033/FSC")
        Dim Session = Tuned.Elements.Find(Of ReliableSessionBindingElement)()
        Assert.Equal(TimeSpan.FromSeconds(5), Session.AcknowledgementInterval)
        Assert.Equal(50, Session.MaxPendingChannels)
        Assert.Equal(20, Session.MaxTransferWindowSize)
        Dim Tcp = Tuned.Elements.Find(Of TcpTransportBindingElement)()
        Assert.Equal(64 * 1024, Tcp.ConnectionBufferSize)
        Assert.Equal("net.tcp://SERVER1:9033/FSC", Tcp.ConnectionPoolSettings.GroupName)
        Assert.Equal(TimeSpan.FromMinutes(15), Tcp.ConnectionPoolSettings.LeaseTimeout)
        Assert.Equal(50, Tcp.MaxPendingAccepts)

        Dim Other As New CustomBinding(New BinaryMessageEncodingBindingElement(), New TcpTransportBindingElement())
        ' The same elements under BasicHttp are left untuned, so the group name is not the
        ' address.
        Config.UpdateBinding(Other, BindingTypes.BasicHttp, "net.tcp://SERVER1:9033/FSC")
        Assert.NotEqual("net.tcp://SERVER1:9033/FSC", Other.Elements.Find(Of TcpTransportBindingElement)().ConnectionPoolSettings.GroupName)
    End Sub

    ' Adapters and addresses
    ''' <summary>This computer's interfaces as AllAdapters lists them (loopback and tunnels left out).</summary>
    Private Shared Function Interfaces() As List(Of NetworkInterface)
        ' This filter matches what AllAdapters is expected to list, so the comparisons below line
        ' up with it.
        Return NetworkInterface.GetAllNetworkInterfaces().Where(Function(n) n.NetworkInterfaceType <> NetworkInterfaceType.Loopback AndAlso n.NetworkInterfaceType <> NetworkInterfaceType.Tunnel).ToList
    End Function

    <Fact>
    Public Sub AdaptersAreListedAndEveryAdapterIsUsedUntilTheUserChooses()
        Dim Config = StartConfig(NewFolder())
        Dim Listed = Config.AllAdapters
        ' Plain entries are real adapters. FilterItem entries add one per distinct interface type,
        ' so two Ethernet and one wireless interface give three plain and two filter entries.
        Dim Plain = Listed.Where(Function(a) (a.Flags And NetAdapterConfig.NetAdapter_Flags.FilterItem) = 0).ToList
        Assert.Equal(Interfaces().Select(Function(n) n.Id).OrderBy(Function(i) i), Plain.Select(Function(a) a.AdapterId).OrderBy(Function(i) i))
        Assert.Equal(Interfaces().Select(Function(n) n.NetworkInterfaceType).Distinct.Count, Listed.Count - Plain.Count)
        ' Until a choice is made, every adapter is used for listening and no change is pending.
        Assert.True(Config.UseAllAdapters)
        Assert.False(Config.AnyChangesPending)
        Assert.Equal(Plain.Select(Function(a) a.AdapterId).OrderBy(Function(i) i), Config.ListenAdapterList.Select(Function(a) a.AdapterId).OrderBy(Function(i) i))

        Dim Mine = Local(Config)
        ' With True, the localhost HTTP address is given; without it, nothing is.
        Assert.Equal({New Uri("http://localhost:8000/FSC/")}, Mine.BaseAddresses("FSC", True))
        Assert.Empty(Mine.BaseAddresses("FSC"))
        Dim Tcp = Mine.AvailableConnectionConfigs().First(Function(c) c.BindingType = BindingTypes.NetTcp)
        ' TCP addresses use the upper-cased name, while the pipe address uses the name as it
        ' stands.
        Assert.Equal({New Uri($"net.tcp://{LocalName.ToUpperInvariant}:{Tcp.PortResolved}")}, Tcp.BaseAddrList())
        Dim Pipe = Mine.AvailableConnectionConfigs().First(Function(c) c.BindingType = BindingTypes.NamedPipe)
        Assert.Equal({New Uri($"net.pipe://{LocalName}")}, Pipe.BaseAddrList())
        Dim Outbound = Config.FindOrCreateComputerConfig("SERVER1").DestinationConfigs.First()
        ' The destination entry for SERVER1 is expected to give this computer's name in its TCP
        ' address, as the assertion states.
        Assert.Equal({New Uri($"net.tcp://{LocalName.ToUpperInvariant}:{Outbound.PortResolved}")}, Outbound.BaseAddrList())
    End Sub

    <Fact>
    Public Sub ChosenAdapterAloneGivesTheAddresses()
        Dim Folder = NewFolder()
        Dim Config = StartConfig(Folder)
        Dim Nic = Interfaces().FirstOrDefault(Function(n) n.GetIPProperties().UnicastAddresses.Any(Function(u) u.Address.AddressFamily = AddressFamily.InterNetwork))
        Assert.True(Nic IsNot Nothing, "This computer needs a network interface with an IPv4 address.")
        Dim Adapter = Config.AllAdapters.Single(Function(a) a.AdapterId = Nic.Id)

        Adapter.IsSelected = True
        Assert.True(Config.AnyChangesPending)
        ' Setting IsSelected back to Nothing clears the pending change, so Nothing means "no
        ' choice made" rather than a choice.
        Adapter.IsSelected = Nothing
        Assert.False(Config.AnyChangesPending)

        ' Select this adapter and leave out the other ones of its type.
        Adapter.IsSelected = True
        ' The filter entry for this adapter's type is set to False, so the other adapters of that
        ' type are left out.
        Config.AllAdapters.Single(Function(a) (a.Flags And NetAdapterConfig.NetAdapter_Flags.FilterItem) <> 0 AndAlso a.NetworkInterfaceType = Nic.NetworkInterfaceType).IsSelected = False
        Config.WriteXMLDatabase()

        ' Reloading from the folder shows the choice was saved: only this adapter is listened on.
        Dim Reloaded = StartConfig(Folder)
        Assert.False(Reloaded.UseAllAdapters)
        Assert.Equal({Nic.Id}, Reloaded.ListenAdapterList.Select(Function(a) a.AdapterId))
        ' The address used is the last IPv4 address of the chosen adapter.
        Dim IPv4 = Nic.GetIPProperties().UnicastAddresses.Last(Function(u) u.Address.AddressFamily = AddressFamily.InterNetwork).Address
        Dim Tcp = Local(Reloaded).AvailableConnectionConfigs().First(Function(c) c.BindingType = BindingTypes.NetTcp)
        Assert.Equal({New Uri($"net.tcp://{IPv4}:{Tcp.PortResolved}")}, Tcp.BaseAddrList())
    End Sub

    ' Checks
    <Fact>
    Public Sub SendersAreCheckedAgainstTheServerAndItsRoutedConnections()
        ' SERVER1 sends from 10.0.0.5 and routes this computer's connection to SERVER2, whose
        ' senders are 10.0.0.7 and 10.0.0.8.
        Dim Update = ReadExport(ExportOfNewFolder({"SERVER1", "SERVER2"}))
        Dim Hub = Update.ServiceConfigs.Single(Function(s) s.ComputerName = "SERVER1")
        Dim Far = Update.ServiceConfigs.Single(Function(s) s.ComputerName = "SERVER2")
        Hub.SendIPAddress = "10.0.0.5"
        Dim ViaHub = Update.AgentConnections.First(Function(c) c.DestServiceConfigId = Far.ServiceConfigId)
        ViaHub.RouteAgentConfigId = Update.AgentConfigs.First(Function(a) a.ServiceConfigId = Hub.ServiceConfigId).AgentConfigId
        ViaHub.RouteServiceConfigId = Hub.ServiceConfigId
        ViaHub.SendIPAddress = "10.0.0.7,10.0.0.8"
        Update.AcceptChanges()

        Dim Config = StartConfig(NewFolder())
        ' No routing is needed until the update brings a connection routed through SERVER1.
        Assert.False(Config.NeedRoutingService())
        Config.ReplaceDataset(Update)
        Assert.True(Config.NeedRoutingService())

        ' The name is given in lower case and still matches. An empty address passes.
        Config.ValidateSendersIPAddress("server1", "")
        Config.ValidateSendersIPAddress("server1", "10.0.0.5")
        Config.ValidateSendersIPAddress("server1", "10.0.0.8")
        Dim Refused = Assert.Throws(Of SPIException)(Sub() Config.ValidateSendersIPAddress("server1", "10.0.0.9"))
        ' The refusal message names this computer, SERVER1 upper-cased, and the refused address.
        Assert.Equal(String.Format(SPI_Msg(6962), LocalName, "SERVER1", "10.0.0.9"), Refused.Message)
        ' SERVER2's listed senders are refused when checked against SERVER2 itself, so they count
        ' only for the routing server.
        Assert.Throws(Of SPIException)(Sub() Config.ValidateSendersIPAddress("SERVER2", "10.0.0.7"))
    End Sub

    ' Remote view
    <Fact>
    Public Sub RemoteViewShowsTheConnectionsToTheServer()
        Dim Config = StartConfig(NewFolder())
        Dim Server = Config.FindOrCreateServiceConfig("SERVER1", "", AgentConfig_Flags.RunService, BindingTypes.NetTcp, EncryptionTypes.None)
        Server.TimeoutSeconds = 45
        Server.DestLimitBytesPerMS = 2000
        For Each Connection In Server.AvailableConnectionConfigs()
            ' Each connection gets 5000, while the server gets 2000. The view below reports the
            ' server's 2000.
            Connection.LimitBytesPerMS = 5000
        Next

        ' The server is found by a lower-case name.
        Dim View = Config.FindOrCreateComputerConfig("server1")
        Dim Agents = Config.CloneConfigDataset().AgentConfigs.Where(Function(a) a.ServiceConfigId = Server.ServiceConfigId)
        Assert.Equal(Agents.Select(Function(a) a.AgentConfigId).OrderBy(Function(g) g), View.DestinationConfigs.Select(Function(d) d.AgentConfigId).OrderBy(Function(g) g))
        ' The available list is the destinations ordered by priority, then binding type, then
        ' port.
        Assert.Equal(View.DestinationConfigs.OrderBy(Function(d) d.Priority).ThenBy(Function(d) d.BindingType).ThenBy(Function(d) d.Port), View.AvailableConnectionConfigs)
        Dim Current = View.CurrentConnectionConfig
        Assert.Same(View.AvailableConnectionConfigs(0), Current)
        Assert.Equal("SERVER1", View.CurConnAccessName)
        Assert.Equal(BindingTypes.NetTcp, View.CurConnBindingType)
        ' The expected port is DefaultTCPPort, which depends on the product id: 7033, 9032, 9031,
        ' or otherwise 9033.
        Assert.Equal(Config.DefaultTCPPort, View.CurConnPort)
        Assert.Equal(Current.EncryptionTypeResolved, View.CurConnEncryptionType)
        Assert.Equal(Current.AgentConfigId, View.CurConnAgentConfigId)
        Assert.Equal(45, View.CurConnTimeoutSeconds)
        Assert.Equal(2000.0, View.CurConnLimitBytesPerMS)
        Assert.False(View.CurConnNeedRoutingService)

        ' This computer's own view reaches each of its agents once (named pipes included).
        Dim Mine = Config.FindOrCreateComputerConfig(LocalName)
        ' Named pipe agents are included here, and each agent appears exactly once.
        Dim MyAgents = Config.CloneConfigDataset().AgentConfigs.Where(Function(a) a.ServiceConfigId = Mine.ServiceConfigId)
        Assert.Equal(MyAgents.Select(Function(a) a.AgentConfigId).OrderBy(Function(g) g), Mine.DestinationConfigs.Select(Function(d) d.AgentConfigId).OrderBy(Function(g) g))
    End Sub
End Class
