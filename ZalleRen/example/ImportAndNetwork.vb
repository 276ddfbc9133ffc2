Imports System.IO
Imports System.ServiceModel
Imports SPIStdBaseWLib

''' <summary>
''' The rest of the example: imports the folder's own export into a second folder beside it, deletes
''' a server there, builds a binding, lists the adapters and addresses, checks a sender and shows
''' the remote view of a server, printing what each returns.
''' </summary>
Module ImportAndNetwork

    ''' <summary>
    ''' Run builds every path from the given folder and relies on the cSPI that Main assigns before
    ''' calling it; each SPIComConfig here is created with it.
    ''' </summary>
    Public Sub Run(Folder As String)
        ' The full path keeps a trailing separator if one was given, which the TrimEnd below
        ' removes before "-import" is appended.
        Folder = Path.GetFullPath(Folder)
        Dim Config As New SPIComConfig(cSPI)
        Config.InitServiceConfig(Path.Combine(Folder, "SyncLockStatus.xml"))
        Dim LocalName As String = MachineName.LocalMachine.ComputerName

        ' Import: this computer and SERVER1 exported, then imported twice into a second folder.
        Dim Exported As String = Config.CloneDBtoXML("REG1", "REG2", New HashSet(Of String) From {LocalName.ToUpperInvariant, "SERVER1"})
        ' Worked example: a folder of "/data/conf/" becomes "/data/conf" and then
        ' "/data/conf-import/SyncLockStatus.xml", a sibling folder rather than a subfolder.
        Dim SecondFile As String = Path.Combine(Folder.TrimEnd(Path.DirectorySeparatorChar) & "-import", "SyncLockStatus.xml")
        ' Created before InitServiceConfig points at a file inside it; CreateDirectory does
        ' nothing when the folder already exists.
        Directory.CreateDirectory(Path.GetDirectoryName(SecondFile))
        Dim Imported As New SPIComConfig(cSPI)
        Imported.InitServiceConfig(SecondFile)
        ' Each ReplaceDataset call gets its own dataset, parsed afresh from the same export string
        ' by ReadExport.
        Imported.ReplaceDataset(ReadExport(Exported))
        Imported.ReplaceDataset(ReadExport(Exported))
        ' Written to disk before ShowFile, because ShowFile reads the file rather than the
        ' in-memory configuration.
        Imported.WriteXMLDatabase()
        ShowFile("Imported twice into " & SecondFile, SecondFile)
        Dim NewItems As List(Of String) = Nothing
        ' Interpolation holes are evaluated left to right, so UpdateConfiguration fills NewItems
        ' before its Count is read.
        Console.WriteLine($"UpdateConfiguration with the same export: {Imported.UpdateConfiguration(ReadExport(Exported), NewItems)}, new items: {NewItems.Count}")
        Console.WriteLine($"MergeConfiguration of the export (it has no database GUID): {Imported.MergeConfiguration(ReadExport(Exported), "OTHERHOST")}")
        Dim FromDatabase As DBAgentConfig = ReadExport(Exported)
        ' Gives the first source database a new GUID so that the merge below can be compared with
        ' the GUID-less one just above.
        FromDatabase.SourceDatabases(0).DBGUID = Guid.NewGuid
        ' AcceptChanges commits the edited GUID, so the row reads as unchanged rather than
        ' modified.
        FromDatabase.AcceptChanges()
        Console.WriteLine($"MergeConfiguration of the export as database {FromDatabase.SourceDatabases(0).DBGUID}: {Imported.MergeConfiguration(FromDatabase, "OTHERHOST")}")

        ' Delete
        Dim Server As ServiceConfig = Imported.FindOrCreateServiceConfig("SERVER1", "", AgentConfig_Flags.RunService, BindingTypes.NetTcp, EncryptionTypes.None)
        ' FindOrCreateServiceConfig returns the SERVER1 entry, creating one if it is absent, so
        ' its id is the one deleted.
        Imported.DeleteServiceConfig(Server.ServiceConfigId)
        ShowFile("After deleting SERVER1", SecondFile)

        ' One binding
        Dim Pipe = DirectCast(Config.CreateBinding(BindingTypes.NamedPipe, EncryptionTypes.None, 4096, True, 10), NetNamedPipeBinding)
        ' Worked example: 10 s is clamped up to 15 s. The pool 4096 * 50 = 204,800 is below 512 KB
        ' and is raised to 524,288. This program id gets 500 connections, and EncryptionTypes.None
        ' takes the configured default.
        Console.WriteLine($"Binding {Pipe.Name} for 4096 bytes and 10 s: MaxBufferPoolSize={Pipe.MaxBufferPoolSize}, MaxReceivedMessageSize={Pipe.MaxReceivedMessageSize}, SendTimeout={Pipe.SendTimeout}, MaxConnections={Pipe.MaxConnections}, Security={Pipe.Security.Mode}")

        ' Adapters and addresses
        For Each Adapter As NetAdapterConfig In Config.AllAdapters
            Console.WriteLine($"Adapter {Adapter.AdapterId}: {Adapter.NetworkInterfaceType}, flags {Adapter.Flags}")
        Next
        Console.WriteLine($"Use all adapters={Config.UseAllAdapters}, listen on {String.Join(", ", From a In Config.ListenAdapterList Select a.AdapterId)}, changes pending={Config.AnyChangesPending}")
        ' LocalName is passed here as it stands; only the export set above upper-cases it.
        Dim Local As ServiceConfig = Config.FindOrCreateServiceConfig(LocalName, "", AgentConfig_Flags.RunService, BindingTypes.NetTcp, EncryptionTypes.None)
        Console.WriteLine($"Base addresses of {LocalName} for FSC: {String.Join(", ", Local.BaseAddresses("FSC", True).AsEnumerable)}")
        For Each Connection As ConnectionConfig In Local.AvailableConnectionConfigs()
            Console.WriteLine($"Addresses of {Connection.ListDisplay.Trim()}: {String.Join(", ", Connection.BaseAddrList())}")
        Next

        ' Checks
        Try
            ' Only an SPIException is reported as a refusal; any other exception leaves Run.
            Config.ValidateSendersIPAddress("SERVER1", "203.0.113.9")
            Console.WriteLine("Sender 203.0.113.9 of SERVER1 accepted")
        Catch ex As SPIException
            Console.WriteLine($"Sender 203.0.113.9 of SERVER1 refused: {ex.Message}")
        End Try
        Console.WriteLine($"Routing service needed={Config.NeedRoutingService()}")

        ' Remote view
        Dim View As ComputerConfig = Config.FindOrCreateComputerConfig("SERVER1")
        Console.WriteLine($"Remote view of {View.ComputerName}: {View.DestinationConfigs.Count} destinations, current {View.CurConnAccessName} {View.CurConnBindingType} port {View.CurConnPort} {View.CurConnEncryptionType}")
        For Each Destination As OutboundConnection In View.AvailableConnectionConfigs
            Console.WriteLine($"Remote view, {Destination.ListDisplay.Trim()}: {String.Join(", ", Destination.BaseAddrList())}")
        Next
    End Sub

    ''' <summary>An export read as the importer reads it.</summary>
    Private Function ReadExport(Xml As String) As DBAgentConfig
        ' Constraints are off while the XML loads, so rows can arrive in any order. Setting them
        ' back to True checks them all and throws if any row breaks one.
        Dim db As New DBAgentConfig With {.EnforceConstraints = False}
        db.ReadXml(New StringReader(Xml))
        db.EnforceConstraints = True
        Return db
    End Function

    ''' <summary>The servers that a configuration file holds, with their agents and the connections to them.</summary>
    Private Sub ShowFile(Title As String, File As String)
        Dim db As New DBAgentConfig With {.EnforceConstraints = False}
        db.ReadXml(File)
        db.EnforceConstraints = True
        For Each s As DBAgentConfig.ServiceConfigsRow In db.ServiceConfigs
            ' Copied to a local so the two lambdas below compare against a plain Guid.
            Dim Id As Guid = s.ServiceConfigId
            ' Agents are counted by their owning server, and connections by their destination
            ' server.
            Console.WriteLine($"{Title}: {s.ComputerName} agents={db.AgentConfigs.Where(Function(a) a.ServiceConfigId = Id).Count} connections to it={db.AgentConnections.Where(Function(c) c.DestServiceConfigId = Id).Count}")
        Next
    End Sub
End Module
