Imports System.IO
Imports System.Security.Cryptography
Imports System.Security.Cryptography.Xml
Imports System.Xml

''' <summary>
''' The library's example: starts the configuration in the folder it is given, as the tray client
''' starts it, and runs the configuration jobs on it, printing what each returns.
''' </summary>
Module Program

    ''' <summary>
    ''' Returns 2 for a wrong argument count and 0 after a full run; exceptions from the steps are
    ''' not caught here.
    ''' </summary>
    Function Main(args As String()) As Integer
        If args.Length <> 1 Then
            Console.WriteLine("usage: mono ZalleRenExample.exe <configuration folder>")
            Return 2
        End If
        Dim ConfigFile As String = Path.Combine(Path.GetFullPath(args(0)), "SyncLockStatus.xml")
        ' Must be assigned before any SPIComConfig is created, including those in
        ' ImportAndNetwork.Run.
        cSPI = New SPIBase("ZalleRenExample", SPIBase.ProductIds.None, "", "", False, SPIBase.SPIProgramIds.SPIProgramLockStatus)

        ' Load
        Dim Config As New SPIComConfig(cSPI)
        Config.InitServiceConfig(ConfigFile)
        ' Existence is tested after InitServiceConfig, so it reports the file as it stands after
        ' initialisation.
        Console.WriteLine($"Load: {ConfigFile} exists={File.Exists(ConfigFile)}")

        ' List and find
        ShowServers("Servers", Config)
        Dim Server As ServiceConfig = Config.FindOrCreateServiceConfig("SERVER1", "", AgentConfig_Flags.ServiceStarted, BindingTypes.NetTcp, EncryptionTypes.None)
        ' These values are read after the find-or-create above, so they reflect any row it added.
        Console.WriteLine($"Found or created {Server.ComputerName}: defined={Config.ComputerAlreadyDefined("SERVER1")}, changes pending={Config.DBHasChanges}, connections defined={Config.HasConnectionsDefined}")
        Console.WriteLine($"Default TCP port {Config.DefaultTCPPort}: {Config.PortDescription}")

        ' Edit and save
        Server.HasScheduler = True
        Server.MaxFileCopies = 4
        Server.TracePath = Path.Combine(Path.GetFullPath(args(0)), "trace")
        Dim Added As ConnectionConfig = Server.AddConnection()
        Console.WriteLine($"Added connection: {Added.ListDisplay}")
        Console.WriteLine($"Current connection of {Server.ComputerName}: {Server.CurConnAccessName} {Server.CurConnBindingType} port {Server.CurConnPort}")
        ' Saved and then read into a fresh SPIComConfig, so the listing below shows what the file
        ' holds.
        Config.WriteXMLDatabase()
        Dim Reloaded As New SPIComConfig(cSPI)
        Reloaded.InitServiceConfig(ConfigFile)
        ShowServers("After save and reload", Reloaded)

        ' Export
        Dim Exported As String = Reloaded.CloneDBtoXML("REG1", "REG2", New HashSet(Of String) From {"SERVER1"})
        ' Whitespace is kept so the signature is checked against the exact text of the export.
        Dim Doc As New XmlDocument() With {.PreserveWhitespace = True}
        Doc.LoadXml(Exported)
        Dim Key As New RSACryptoServiceProvider()
        ' The key is taken from the first PublicKey element of the export itself.
        Key.FromXmlString(Doc.GetElementsByTagName("PublicKey")(0).InnerText)
        Dim Signed As New SignedXml(Doc)
        Signed.LoadXml(CType(Doc.GetElementsByTagName("Signature")(0), XmlElement))
        ' CheckSignature verifies the first Signature element against that key.
        Console.WriteLine($"Export: {Exported.Length} characters, servers {String.Join(", ", From n As XmlNode In Doc.GetElementsByTagName("ComputerName") Select n.InnerText)}, signature valid={Signed.CheckSignature(Key)}")
        ' Passes the raw argument; Run resolves its own full path.
        ImportAndNetwork.Run(args(0))
        Return 0
    End Function

    Private Sub ShowServers(Title As String, Config As SPIComConfig)
        For Each sc As ServiceConfig In Config.ServiceConfigList()
            Console.WriteLine($"{Title}: {sc.ComputerName} scheduler={sc.HasScheduler} connections={String.Join("; ", From c In sc.AvailableConnectionConfigs() Select c.ListDisplay)}")
        Next
    End Sub
End Module
