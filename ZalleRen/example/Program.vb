Imports System.IO
Imports System.Security.Cryptography
Imports System.Security.Cryptography.Xml
Imports System.Xml

''' <summary>
''' The library's example: starts the configuration in the folder it is given, as the tray client
''' starts it, and runs the configuration jobs on it, printing what each returns.
''' </summary>
Module Program

    Function Main(args As String()) As Integer
        If args.Length <> 1 Then
            Console.WriteLine("usage: mono ZalleRenExample.exe <configuration folder>")
            Return 2
        End If
        Dim ConfigFile As String = Path.Combine(Path.GetFullPath(args(0)), "SyncLockStatus.xml")
        cSPI = New SPIBase("ZalleRenExample", SPIBase.ProductIds.None, "", "", False, SPIBase.SPIProgramIds.SPIProgramLockStatus)

        ' Z1 load
        Dim Config As New SPIComConfig(cSPI)
        Config.InitServiceConfig(ConfigFile)
        Console.WriteLine($"Z1 load: {ConfigFile} exists={File.Exists(ConfigFile)}")

        ' Z2 list and find
        ShowServers("Z2 servers", Config)
        Dim Server As ServiceConfig = Config.FindOrCreateServiceConfig("SERVER1", "", AgentConfig_Flags.ServiceStarted, BindingTypes.NetTcp, EncryptionTypes.None)
        Console.WriteLine($"Z2 found or created {Server.ComputerName}: defined={Config.ComputerAlreadyDefined("SERVER1")}, changes pending={Config.DBHasChanges}, connections defined={Config.HasConnectionsDefined}")
        Console.WriteLine($"Z2 default TCP port {Config.DefaultTCPPort}: {Config.PortDescription}")

        ' Z3 edit and save
        Server.HasScheduler = True
        Server.MaxFileCopies = 4
        Server.TracePath = Path.Combine(Path.GetFullPath(args(0)), "trace")
        Dim Added As ConnectionConfig = Server.AddConnection()
        Console.WriteLine($"Z3 added connection: {Added.ListDisplay}")
        Console.WriteLine($"Z3 current connection of {Server.ComputerName}: {Server.CurConnAccessName} {Server.CurConnBindingType} port {Server.CurConnPort}")
        Config.WriteXMLDatabase()
        Dim Reloaded As New SPIComConfig(cSPI)
        Reloaded.InitServiceConfig(ConfigFile)
        ShowServers("Z3 after save and reload", Reloaded)

        ' Z4 export
        Dim Exported As String = Reloaded.CloneDBtoXML("REG1", "REG2", New HashSet(Of String) From {"SERVER1"})
        Dim Doc As New XmlDocument() With {.PreserveWhitespace = True}
        Doc.LoadXml(Exported)
        Dim Key As New RSACryptoServiceProvider()
        Key.FromXmlString(Doc.GetElementsByTagName("PublicKey")(0).InnerText)
        Dim Signed As New SignedXml(Doc)
        Signed.LoadXml(CType(Doc.GetElementsByTagName("Signature")(0), XmlElement))
        Console.WriteLine($"Z4 export: {Exported.Length} characters, servers {String.Join(", ", From n As XmlNode In Doc.GetElementsByTagName("ComputerName") Select n.InnerText)}, signature valid={Signed.CheckSignature(Key)}")
        Part2.Run(args(0))
        Return 0
    End Function

    Private Sub ShowServers(Title As String, Config As SPIComConfig)
        For Each sc As ServiceConfig In Config.ServiceConfigList()
            Console.WriteLine($"{Title}: {sc.ComputerName} scheduler={sc.HasScheduler} connections={String.Join("; ", From c In sc.AvailableConnectionConfigs() Select c.ListDisplay)}")
        Next
    End Sub
End Module
