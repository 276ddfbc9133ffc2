Imports System.IO
Imports System.Security.Cryptography
Imports System.Security.Cryptography.Xml
Imports System.Text.RegularExpressions
Imports System.Xml
Imports Microsoft.Win32
Imports Xunit

''' <summary>Load, list and find, edit and save, export: the jobs as the client runs them.</summary>
Public Class LoadEditAndExportTests

    ' Load
    <Fact>
    Public Sub FirstStartCreatesTheLocalConfigurationAndTheSecondReadsItBack()
        ' Each test gets a new empty folder, so StartConfig finds no file there and takes the
        ' first-start path.
        Dim Folder = NewFolder()
        StartConfig(Folder)
        Dim db = ReadFile(Folder)
        ' The local database is the SourceDatabases row keyed by Guid.Empty. On a first start it
        ' must exist, along with exactly one ServiceConfigs row for this computer, and that row
        ' has two agent rows.
        Assert.NotNull(db.SourceDatabases.FindByDBGUID(Guid.Empty))
        Dim Local = Assert.Single(db.ServiceConfigs.Where(Function(s) s.ComputerName = LocalName AndAlso s.DBGUID = Guid.Empty))
        Assert.Equal(2, db.AgentConfigs.Where(Function(a) a.ServiceConfigId = Local.ServiceConfigId).Count)

        ' The file text is captured before the second start, so any rewrite during that start
        ' shows up as a difference below.
        Dim Written = File.ReadAllText(ConfigFile(Folder))
        Dim Again = StartConfig(Folder)
        ' Reading back an unchanged file must leave the dataset unmodified, and the file must stay
        ' the same text.
        Assert.False(Again.DBHasChanges)
        Assert.Equal(Written, File.ReadAllText(ConfigFile(Folder)))
    End Sub

    <Fact>
    Public Sub DamagedFileIsRecreated()
        Dim Folder = NewFolder()
        ' The XML is cut off with unclosed elements. Starting on it must not fail, and it must
        ' leave a file that holds the local server.
        File.WriteAllText(ConfigFile(Folder), "<DBAgentConfig><ServiceConfigs>")
        StartConfig(Folder)
        Assert.Single(ReadFile(Folder).ServiceConfigs.Where(Function(s) s.ComputerName = LocalName))
    End Sub

    <Fact>
    Public Sub SharedFileNamedByTheRegistryIsMerged()
        Dim Config = StartWithSharedFile()
        ' REMOTE1 exists only in the shared file, so finding it in the list shows that the shared
        ' file was merged in.
        Assert.Contains("REMOTE1", Config.ServiceConfigList().Select(Function(s) s.ComputerName))
        Dim Local = Config.FindOrCreateServiceConfig(LocalName, "", AgentConfig_Flags.RunService, BindingTypes.NetTcp, EncryptionTypes.None)
        ' The access name is passed in lower case while the shared file stores REMOTEHOST. The
        ' expected REMOTE1 shows that the match ignores case and returns the computer name of the
        ' server that owns the access name.
        Assert.Equal("REMOTE1", Local.DuplicateAccessNameUse("remotehost"))
    End Sub

    ''' <summary>
    ''' Starts a configuration whose registry entry names a shared folder holding a database with
    ''' the server REMOTE1 (reached as REMOTEHOST).
    ''' </summary>
    Private Shared Function StartWithSharedFile() As SPIComConfig
        Dim RemoteFolder = NewFolder()
        Dim SharedDb As New DBAgentConfig
        ' The source database gets a new GUID rather than Guid.Empty, so it is not the local
        ' database of the configuration being started.
        Dim Src = SharedDb.SourceDatabases.AddSourceDatabasesRow(Guid.NewGuid, Date.UtcNow, SPIBase.DBDateZero, "Shared", 0, "", "", "", 1)
        Dim Remote = SharedDb.ServiceConfigs.AddServiceConfigsRow(Guid.NewGuid, "", Src, 0, "REMOTE1", "", 0, Date.UtcNow, "admin", 0, 1, 0, 0, 0, 0, 0, "", 0, "", 0, 0)
        ' The agent row hangs off Remote and gives REMOTE1 the access name REMOTEHOST on port
        ' 9100.
        SharedDb.AgentConfigs.AddAgentConfigsRow(Guid.NewGuid, Remote, "REMOTEHOST", 9100, BindingTypes.NetTcp, 0, AgentConfig_Flags.RunService, Date.UtcNow, "admin", 0, 1, 0, 0)
        ' The shared file is written under the same file name that ConfigFile uses.
        SharedDb.WriteXml(Path.Combine(RemoteFolder, "SyncLockStatus.xml"), XmlWriteMode.IgnoreSchema)
        ' The registry value points the configuration at the shared folder; writing under
        ' LocalMachine needs the rights to do so.
        Using Key = Registry.LocalMachine.CreateSubKey("Software\BravaDor\SyncLockStatus7")
            Key.SetValue("ConnectionConfigPath", RemoteFolder)
        End Using
        ' The Finally removes the key even if the start throws, so later tests do not pick up the
        ' shared folder.
        Try
            ' The local folder is new and empty, so REMOTE1 can only come from the folder named in
            ' the registry.
            Return StartConfig(NewFolder())
        Finally
            Registry.LocalMachine.DeleteSubKeyTree("Software\BravaDor\SyncLockStatus7")
        End Try
    End Function

    ' List and find
    <Fact>
    Public Sub ServersAreFoundWhateverTheCaseAndNewOnesGetTheirAgents()
        Dim Config = StartConfig(NewFolder())
        ' Saving first clears DBHasChanges, so the true value asserted later comes only from the
        ' server created below.
        Config.WriteXMLDatabase()
        Assert.False(Config.DBHasChanges)
        Dim Server = Config.FindOrCreateServiceConfig("server1", "", AgentConfig_Flags.RunService, BindingTypes.NetTcp, EncryptionTypes.None)
        ' A lower-case and then an upper-case name give the same object. The lookup ignores case,
        ' and the second call creates nothing.
        Assert.Same(Server, Config.FindOrCreateServiceConfig("SERVER1", "", AgentConfig_Flags.RunService, BindingTypes.NetTcp, EncryptionTypes.None))
        Assert.True(Config.DBHasChanges)
        ' Counting on a cloned dataset shows that creating a server through
        ' FindOrCreateServiceConfig adds two agent rows for it.
        Assert.Equal(2, Config.CloneConfigDataset().AgentConfigs.Where(Function(a) a.ServiceConfigId = Server.ServiceConfigId).Count)
        Assert.Single(Config.ServiceConfigList().Where(Function(s) s.ComputerNameUpper = "SERVER1"))
        Assert.True(Config.ComputerAlreadyDefined("server1"))
        Assert.True(Config.ComputerAlreadyDefined("SERVER1"))
        Assert.False(Config.ComputerAlreadyDefined("server9"))
        Assert.True(Config.HasConnectionsDefined)

        ' Passing False as the second argument creates the server without agent rows, as the next
        ' assertion checks.
        Dim Bare = Config.FindOrCreateServiceConfig2("server2", False, "", AgentConfig_Flags.RunService, BindingTypes.NetTcp, EncryptionTypes.None, 0, Server_ServiceConfigsFlags.None)
        Assert.Empty(Config.CloneConfigDataset().AgentConfigs.Where(Function(a) a.ServiceConfigId = Bare.ServiceConfigId))
        ' Computer configurations are also found regardless of case, so both calls return one
        ' object.
        Assert.Same(Config.FindOrCreateComputerConfig("Server1"), Config.FindOrCreateComputerConfig("SERVER1"))
    End Sub

    <Fact>
    Public Sub ServerProgramGivesAClientConnectingMachineNoDefaultAgents()
        Dim Folder = NewFolder()
        ' The program id here is ConnectUltra_server, unlike the SPIProgramLockStatus that
        ' StartConfig uses.
        cSPI = New SPIBase("ZalleRen.Tests", SPIBase.ProductIds.ConnectUltra, "", "", False, SPIBase.SPIProgramIds.ConnectUltra_server)
        Dim Config As New SPIComConfig(cSPI, SPIBase.ProductIds.ConnectUltra)
        Config.InitServiceConfig(ConfigFile(Folder))
        Dim Server = Config.FindOrCreateServiceConfig("SERVER1", "", AgentConfig_Flags.RunService, BindingTypes.NetTcp, EncryptionTypes.None)
        ' The flag is set before saving, so the reloaded configuration sees a server marked
        ' ClientCreatesConnection.
        Server.Flags = Server_ServiceConfigsFlags.ClientCreatesConnection
        Config.WriteXMLDatabase()
        Dim Again As New SPIComConfig(cSPI, SPIBase.ProductIds.ConnectUltra)
        Again.InitServiceConfig(ConfigFile(Folder))
        ' ServiceConfigList is called only for its effect on the dataset. The count afterwards
        ' must still be the two agents created above, so listing added none for this server.
        Again.ServiceConfigList()
        Assert.Equal(2, Again.CloneConfigDataset().AgentConfigs.Where(Function(a) a.ServiceConfigId = Server.ServiceConfigId).Count)
    End Sub

    <Fact>
    Public Sub DefaultPortFollowsTheProduct()
        cSPI = New SPIBase("ZalleRen.Tests")
        ' Without a product id the port is 9033, and each product id below maps to its own port.
        Assert.Equal(9033, New SPIComConfig(cSPI).DefaultTCPPort)
        Assert.Equal(7033, New SPIComConfig(cSPI, SPIBase.ProductIds.SPI_Collector).DefaultTCPPort)
        Assert.Equal(9032, New SPIComConfig(cSPI, SPIBase.ProductIds.SPI_Analyzer).DefaultTCPPort)
        Assert.Equal(9031, New SPIComConfig(cSPI, SPIBase.ProductIds.SPI_ChangeCalendar).DefaultTCPPort)
        ' For SPI_QS the port is checked through the description text rather than DefaultTCPPort.
        Assert.Contains("9032", New SPIComConfig(cSPI, SPIBase.ProductIds.SPI_QS).PortDescription)
    End Sub

    ' Edit and save
    <Fact>
    Public Sub EditedServerAndConnectionsSurviveSaveAndReload()
        Dim Folder = NewFolder()
        Dim Config = StartConfig(Folder)
        Dim Server = Config.FindOrCreateServiceConfig("SERVER1", "", AgentConfig_Flags.RunService, BindingTypes.NetTcp, EncryptionTypes.None)
        Server.MaxFileCopies = 4
        Server.TimeoutSeconds = 30
        Server.TraceIO = True
        Server.TracePath = "/var/trace"
        Server.SystemLimitMbps = 100
        ' The port of the new connection is the only value known about it, so it serves as the key
        ' for finding the connection again, also after reload.
        Dim NewPort = Server.AddConnection().Port
        Dim Added = Server.DestinationConfigs.Single(Function(c) c.Port = NewPort)
        Added.LimitMbps = 10
        Server.CurrentConnectionConfig = Added
        ' A server that does not listen here has no listen ports to notify.
        Server.AllPropertiesChanged()
        ' CurConnPort follows the resolved port of the current connection, while the current
        ' timeout comes from the server's TimeoutSeconds.
        Assert.Equal(Added.PortResolved, Server.CurConnPort)
        Assert.Equal(30, Server.CurConnTimeoutSeconds)
        Config.WriteXMLDatabase()

        ' A second start reads the saved file, and FindOrCreateServiceConfig finds the existing
        ' SERVER1 instead of creating one.
        Dim Reloaded = StartConfig(Folder).FindOrCreateServiceConfig("SERVER1", "", AgentConfig_Flags.RunService, BindingTypes.NetTcp, EncryptionTypes.None)
        ' The expected values are written as Short literals to match the types of these
        ' properties.
        Assert.Equal(4S, Reloaded.MaxFileCopies)
        Assert.Equal(30S, Reloaded.TimeoutSeconds)
        Assert.True(Reloaded.TraceIO)
        Assert.Equal("/var/trace", Reloaded.TracePath)
        Assert.Equal(100.0, Reloaded.SystemLimitMbps)
        Dim Kept = Reloaded.AvailableConnectionConfigs().Single(Function(c) c.Port = NewPort)
        Assert.Equal(10.0, Kept.LimitMbps)

        ' Deleting an id that matches no connection leaves the existing connections in place.
        Reloaded.DeleteConnection(Guid.NewGuid)
        Assert.Contains(Kept, Reloaded.AvailableConnectionConfigs())
        Reloaded.DeleteConnection(Kept.AgentConfigId)
        Assert.DoesNotContain(Reloaded.AvailableConnectionConfigs(), Function(c) c.Port = NewPort)
        ' Reading the file directly shows the agent row gone, so DeleteConnection also writes the
        ' change to disk.
        Assert.Null(ReadFile(Folder).AgentConfigs.FindByAgentConfigId(Kept.AgentConfigId))
    End Sub

    <Fact>
    Public Sub RefreshLocalDBReadsWhatAnotherInstanceSaved()
        Dim Folder = NewFolder()
        ' Two configurations on one folder stand for two programs sharing the same file.
        Dim First = StartConfig(Folder)
        Dim Server = First.FindOrCreateServiceConfig("SERVER1", "", AgentConfig_Flags.RunService, BindingTypes.NetTcp, EncryptionTypes.None)
        First.WriteXMLDatabase()
        Dim Second = StartConfig(Folder)
        Second.FindOrCreateServiceConfig("SERVER1", "", AgentConfig_Flags.RunService, BindingTypes.NetTcp, EncryptionTypes.None).MaxFileCopies = 9
        Second.WriteXMLDatabase()

        ' Refreshing through the first instance picks up the MaxFileCopies of 9 saved by the
        ' second. The local server keeps 0.
        Server.RefreshLocalDB()
        Dim Refreshed = First.CloneConfigDataset().ServiceConfigs
        Assert.Equal(9S, Refreshed.Single(Function(s) s.ComputerName = "SERVER1").MaxFileCopies)
        Assert.Equal(0S, Refreshed.Single(Function(s) s.ComputerName = LocalName).MaxFileCopies)

        ' A server of a hand-made file that names no database belongs to this computer's database.
        File.WriteAllText(ConfigFile(Folder), Regex.Replace(File.ReadAllText(ConfigFile(Folder)), "<DBGUID>[^<]*</DBGUID>(\s*<ServerId>\d+</ServerId>\s*<ComputerName>SERVER1<)", "$1"))
        Dim Third = StartConfig(Folder)
        ' The refresh goes through the local server and still finds SERVER1 with 9. This shows the
        ' row without a DBGUID was loaded under the local database.
        Third.FindOrCreateServiceConfig(LocalName, "", AgentConfig_Flags.RunService, BindingTypes.NetTcp, EncryptionTypes.None).RefreshLocalDB()
        Assert.Equal(9S, Third.CloneConfigDataset().ServiceConfigs.Single(Function(s) s.ComputerName = "SERVER1").MaxFileCopies)
    End Sub

    ' Export
    <Fact>
    Public Sub ExportsAreSignedAndHoldOnlyTheServersAskedFor()
        Dim Config = StartWithSharedFile()
        ' SERVER1 and SERVER2 are added next to REMOTE1, which comes from the shared file.
        For Each Name In {"SERVER1", "SERVER2"}
            Config.FindOrCreateServiceConfig(Name, "", AgentConfig_Flags.RunService, BindingTypes.NetTcp, EncryptionTypes.None)
        Next

        ' Only SERVER1 is asked for. R1 and R2 go into the export, which comes back as signed XML
        ' text.
        Dim Exported = Config.CloneDBtoXML("R1", "R2", New HashSet(Of String) From {"SERVER1"})
        Assert.True(SignatureHolds(Exported))
        ' Changing one server name changes the signed content, so the signature check must fail.
        Assert.False(SignatureHolds(Exported.Replace("SERVER1", "SERVER3")))
        Dim db = ReadExport(Exported)
        ' SERVER2, REMOTE1 and the local server are all left out, and only SERVER1 is exported.
        Assert.Equal({"SERVER1"}, db.ServiceConfigs.Select(Function(s) s.ComputerName).ToArray)
        ' The first argument ends up in Reg1 of the first source database row.
        Assert.Equal("R1", db.SourceDatabases(0).Reg1)

        Dim Remote = Config.FindOrCreateServiceConfig("REMOTE1", "", AgentConfig_Flags.RunService, BindingTypes.NetTcp, EncryptionTypes.None)
        ' A per-server export is signed as well and holds just that one server.
        Dim ServerExport = Remote.BuildConnectionDataSet()
        Assert.True(SignatureHolds(ServerExport))
        Assert.Equal({"REMOTE1"}, ReadExport(ServerExport).ServiceConfigs.Select(Function(s) s.ComputerName).ToArray)
        Dim ComputerExport = Config.FindOrCreateComputerConfig("REMOTE1").BuildConnectionDataSet()
        Assert.True(SignatureHolds(ComputerExport))
        ' The computer export may hold more servers than REMOTE1, so the test uses Contains rather
        ' than Equal.
        Assert.Contains("REMOTE1", ReadExport(ComputerExport).ServiceConfigs.Select(Function(s) s.ComputerName))

        Dim Copy = Config.CloneConfigDataset()
        ' Unlike an export, the clone carries no public key and no network adapters.
        Assert.Equal("", Copy.SourceDatabases(0).PublicKey)
        Assert.Empty(Copy.NetAdapters)
        ' Renaming inside the copy leaves the configuration's own list unchanged.
        Copy.ServiceConfigs.First().ComputerName = "CHANGED"
        Assert.DoesNotContain("CHANGED", Config.ServiceConfigList().Select(Function(s) s.ComputerName))
    End Sub

    <Fact>
    Public Sub CollectorExportAddsTheLocalServersWithoutAnalysis()
        ' Under the collector product the export rules differ from the default product.
        Dim Config = StartConfig(NewFolder(), SPIBase.ProductIds.SPI_Collector)
        ' The flag is cast from the ServiceConfigFlags enum to Server_ServiceConfigsFlags. SERVER1
        ' is not asked for in the export below, yet it must appear there.
        Config.FindOrCreateServiceConfig("SERVER1", "", AgentConfig_Flags.RunService, BindingTypes.NetTcp, EncryptionTypes.None).Flags = CType(SPIStdEnumLib.ServiceConfigFlags.NoPerformanceAnalysis, Server_ServiceConfigsFlags)
        Config.FindOrCreateServiceConfig("SERVER2", "", AgentConfig_Flags.RunService, BindingTypes.NetTcp, EncryptionTypes.None)
        Dim Exported = ReadExport(Config.CloneDBtoXML("R1", "R2", New HashSet(Of String) From {"SERVER2"}))
        ' Sorting the names makes the comparison independent of row order in the export.
        Assert.Equal({"SERVER1", "SERVER2"}, Exported.ServiceConfigs.Select(Function(s) s.ComputerName).OrderBy(Function(n) n))
    End Sub

    ''' <summary>Checks the export's signature against the public key it carries.</summary>
    Private Shared Function SignatureHolds(Xml As String) As Boolean
        ' Whitespace is preserved so the document stays exactly as it was signed. Normalising it
        ' would change the signed content and make the check fail.
        Dim Doc As New XmlDocument With {.PreserveWhitespace = True}
        Doc.LoadXml(Xml)
        Dim Key As New RSACryptoServiceProvider
        ' The RSA public key is read from the first PublicKey element of the document itself, in
        ' the XML form that FromXmlString expects.
        Key.FromXmlString(Doc.GetElementsByTagName("PublicKey")(0).InnerText)
        Dim Signed As New SignedXml(Doc)
        ' The first Signature element is loaded. CheckSignature returns False once the signed
        ' content differs from what was signed.
        Signed.LoadXml(CType(Doc.GetElementsByTagName("Signature")(0), XmlElement))
        Return Signed.CheckSignature(Key)
    End Function
End Class
