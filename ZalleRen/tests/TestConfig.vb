Imports System.IO
Imports Xunit

' The configuration shares one SPIBase (cSPI) across the process, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Starts configurations the way the tray client does, each in a folder of its own.</summary>
Friend Module TestConfig

    Friend Function NewFolder() As String
        Dim Folder As String = Path.Combine(Path.GetTempPath(), "ZalleRenTests", Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Folder)
        Return Folder
    End Function

    Friend Function ConfigFile(Folder As String) As String
        Return Path.Combine(Folder, "SyncLockStatus.xml")
    End Function

    ''' <summary>New SPIComConfig(cSPI, ProductId), then InitServiceConfig on the folder's file.</summary>
    Friend Function StartConfig(Folder As String, Optional ProductId As SPIBase.ProductIds = SPIBase.ProductIds.None) As SPIComConfig
        cSPI = New SPIBase("ZalleRen.Tests", ProductId, "", "", False, SPIBase.SPIProgramIds.SPIProgramLockStatus)
        Dim Config As New SPIComConfig(cSPI, ProductId)
        Config.InitServiceConfig(ConfigFile(Folder))
        Return Config
    End Function

    ''' <summary>The configuration file as written, read into a DBAgentConfig of its own.</summary>
    Friend Function ReadFile(Folder As String) As DBAgentConfig
        Return ReadExport(File.ReadAllText(ConfigFile(Folder)))
    End Function

    ''' <summary>A configuration's XML (a file or an export), read as the importer reads it.</summary>
    Friend Function ReadExport(Xml As String) As DBAgentConfig
        Dim db As New DBAgentConfig With {.EnforceConstraints = False}
        db.ReadXml(New StringReader(Xml))
        db.EnforceConstraints = True
        Return db
    End Function

    Friend ReadOnly Property LocalName As String
        Get
            Return SPIStdBaseWLib.MachineName.LocalMachine.ComputerName
        End Get
    End Property
End Module
