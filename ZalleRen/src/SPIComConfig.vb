' Builds a filtered copy of the shared agent configuration dataset for a target database and set
' of servers, and exposes per-product network defaults. CloneDBForServers copies s_DBConfig under
' a read lock on s_LockDBAndConfig, then strips the copy in passes: foreign source databases, TCP
' message agents, connections whose source is outside the server set, and service configs outside
' it. Each pass ends with AcceptChanges, so the next query sees only surviving rows.
' PortDescription is built once from message texts and DefaultTCPPort and then cached.
Imports SPIStdBaseLib.SPIBase
Imports SPIDBLib
Imports System.ServiceModel
Imports System.ServiceModel.Description
Imports System.Text
Imports SPIStdEnumLib
Imports SPIStdBaseWLib
Imports System.Data.SqlClient
Imports System.Collections.Concurrent
Partial Public Class SPIComConfig : Implements IDisposable

    ''' <summary>
    ''' Shared configuration dataset; CloneDBForServers reads it only while holding the read lock
    ''' and changes only its copy.
    ''' </summary>
    Friend s_DBConfig As DBAgentConfig

Private Function CloneDBForServers(ByVal ServerNameList As HashSet(Of String), ByVal ForDBGuid As Guid, ByVal KeepLocalDB As Boolean) As DBAgentConfig
Dim iLevel As Integer
Try
    iLevel = cSPI.SPIEnter("ServiceConfig.CloneDBForServers", EnterExitTraceLevels.Normal)
    If cSPI.cSPILog.LogIsActive Then
        If ServerNameList IsNot Nothing AndAlso ServerNameList.Count > 0 Then
            cSPI.cSPILog.InsertMsg($"ServerNameList={String.Join(", ", ServerNameList.ToArray)}{Environment.NewLine}ForDBGuid={ForDBGuid}, KeepLocalDB={KeepLocalDB}", True, True)
        Else
            cSPI.cSPILog.InsertMsg($"No ServerNameList{Environment.NewLine}ForDBGuid={ForDBGuid}, KeepLocalDB={KeepLocalDB}", True, True)
        End If
    End If
    Dim retDB As DBAgentConfig = Nothing
    ' The lock covers only the copy, so all filtering below runs on retDB without blocking
    ' writers.
    Using SPIStdBaseLib.SPIReaderWriterWait.CreateReadLock(s_LockDBAndConfig)
        If cSPI.cSPILog.LogIsActive Then
            If cSPI.DebugMode OrElse m_TraceConfigChanges OrElse ((cSPI.cSPILog.DetailLevel And EventLogDetailLevels.ConfigSetting) <> 0) Then
                cSPI.cSPILog.InsertMsg( _
                    $"s_DBConfig before clone: {Environment.NewLine}{SPIDBLib.SPIAdoNet.DisplayDatasetRows(s_DBConfig, True)}", True, True)
            End If
        End If
        retDB = CType(s_DBConfig.Copy, DBAgentConfig)
    End Using
    ' Assumes SourceDatabases has at least one row; with none, the index throws and the Catch
    ' rethrows it.
    retDB.SourceDatabases(0).PublicKey = ""
    If Not KeepLocalDB Then
        retDB.NetAdapters.Clear()
    End If
    ' Remove source database rows that are not for the server (these should have already been deleted
    ' from the source DB but not from the filtered array)
    Dim removeSrcDBs = (From d As DBAgentConfig.SourceDatabasesRow In retDB.SourceDatabases Where d.DBGUID <> ForDBGuid Select d).ToList
    If removeSrcDBs.Count > 0 Then
        For Each d In removeSrcDBs
            ' Local rows (empty DBGUID) survive only when KeepLocalDB is True. With ForDBGuid=G
            ' and rows {G, Empty, H}, True deletes H and keeps Empty, while False deletes both.
            If d.DBGUID <> Guid.Empty OrElse KeepLocalDB = False Then
                d.Delete()
            End If
        Next
        retDB.AcceptChanges()
    End If
    If KeepLocalDB Then
        ' A local service config is deleted when its computer name, compared upper-cased, also
        ' appears under ForDBGuid, so that server is listed once.
        Dim remove = (From s In retDB.ServiceConfigs Where s.DBGUID = Guid.Empty Select s).ToList
        Dim removeServers = (From s In retDB.ServiceConfigs Where s.DBGUID = ForDBGuid Select s.ComputerName.ToUpperInvariant).ToList
        For Each s In remove
            If removeServers.Contains(s.ComputerName.ToUpperInvariant) Then
                ' ignore duplicates
                s.Delete()
            End If
        Next
        retDB.AcceptChanges()
    End If
    ' TCPMessage agents are removed whatever the server filter.
    Dim removeAgents = (From a As DBAgentConfig.AgentConfigsRow In retDB.AgentConfigs Where a.BindingType = NetworkConnectionTypes.TCPMessage Select a).ToList
    For Each a In removeAgents
        a.Delete()
    Next
    retDB.AcceptChanges()
    ' Nothing skips all server filtering. An empty set removes every connection and every service
    ' config except any local no-analysis servers added below.
    If ServerNameList IsNot Nothing Then
        ' Row names are upper-cased before List.Contains, which compares case-sensitively, so
        ' entries in ServerNameList must already be upper case to match.
        Dim servers = New List(Of String)(ServerNameList)
        If cSPI.ProductCategory = ProductCategories.SPI_Collector OrElse
                cSPI.ProductCategory = ProductCategories.SPI_Analyzer Then
            ' Local servers that do NOT have an analyzer (or collector) set are not replicated, so
            ' send a signal to each analyzer to "clean up" and remove these servers
            Dim noPA = (From s In retDB.ServiceConfigs Where s.DBGUID = Guid.Empty AndAlso (s.Flags And ServiceConfigFlags.NoPerformanceAnalysis) <> ServiceConfigFlags.None Select s.ComputerName.ToUpperInvariant).ToList
            If noPA.Count > 0 Then
                servers.AddRange(noPA)
            End If
        End If
        ' Get all destination server names for connections originating at the passed "Source" server
        Dim dest = (From c In retDB.AgentConnections
                Join s In retDB.ServiceConfigs On c.SourceServiceConfigId Equals s.ServiceConfigId
                Join d In retDB.ServiceConfigs On c.DestServiceConfigId Equals d.ServiceConfigId
                Where servers.Contains(s.ComputerName.ToUpperInvariant)
                Select d.ComputerName.ToUpperInvariant).ToList
        If dest.Count > 0 Then
            servers.AddRange(dest)
        End If
        ' DefaultIfEmpty gives Nothing when the connection's source service config is missing or
        ' not in servers, and only those connections are selected for deletion.
        Dim removeC = (From c In retDB.AgentConnections
                From s In retDB.ServiceConfigs.Where(Function(x) x.ServiceConfigId = c.SourceServiceConfigId AndAlso servers.Contains(x.ComputerName.ToUpperInvariant)).DefaultIfEmpty
                Where s Is Nothing
                Select c).ToList
        If removeC.Count > 0 Then
            For Each c In removeC
                c.Delete()
            Next
            retDB.AcceptChanges()
        End If
        ' now, remove any global servers that do not meet the filter criteria.
        Dim remove = (From s In retDB.ServiceConfigs Where servers.Contains(s.ComputerName.ToUpperInvariant) = False Select s).ToList
        For Each s In remove
            s.Delete()
        Next
        retDB.AcceptChanges()
    End If
    SPIDBLib.SPIAdoNet.ForceAllUTCTimes(retDB)
    If cSPI.cSPILog.LogIsActive Then
        If cSPI.DebugMode OrElse m_TraceConfigChanges OrElse ((cSPI.cSPILog.DetailLevel And EventLogDetailLevels.ConfigSetting) <> 0) Then
            cSPI.cSPILog.InsertMsg("CloneDBForServers output: " & Environment.NewLine & _
                    SPIDBLib.SPIAdoNet.DisplayDatasetRows(retDB, True), True, True)
        End If
    End If
    Return retDB
Catch ex As Exception
    ' Attaches the error through SPI_AssertErrAttach and rethrows it unchanged. Finally pairs
    ' SPIExit with the SPIEnter level on every path.
    SPI_AssertErrAttach(ex, "", "")
    Throw
Finally
    cSPI.SPIExit(iLevel)
End Try
End Function


    ''' <summary>
    ''' Collector products get 7033, analyzer products and SPI_QS get 9032, the third listed group
    ''' gets 9031, and any other ProductId falls through to 9033.
    ''' </summary>
    Public ReadOnly Property DefaultTCPPort() As Integer
        Get
            Select Case Me.ProductId
                Case ProductIds.SPI_Collector, ProductIds.SPI_CollectorNOPEM, ProductIds.SelveNiaCollector
                    Return 7033
                Case ProductIds.SPI_Analyzer, ProductIds.SelveNiaAnalyzer, ProductIds.SPI_AnalyzerNOPEM, ProductIds.SPI_QS
                    Return 9032
                Case ProductIds.SPI_ChangeCalendar, ProductIds.SelveNiaData, ProductIds.SPI_PEMClient, ProductIds.GetSystemHealth
                    Return 9031
            End Select
            Return 9033
        End Get
    End Property

    Private _PortDescription As String
    Public ReadOnly Property PortDescription() As String
        Get
            ' Nothing means not yet built. After the first read the text is fixed, so a later
            ' change to ProductId does not update the port shown.
            If _PortDescription Is Nothing Then
                Dim s As New System.Text.StringBuilder(2048)
                s.Append(SPI_Msg(SPIStdEnumLib.SPIMsgCodeEnums.PortDescriptionLine1))
                s.Append(SPI_Msg(SPIStdEnumLib.SPIMsgCodeEnums.PortDescriptionLine2))
                s.AppendFormat(SPI_Msg(SPIStdEnumLib.SPIMsgCodeEnums.PortDescriptionLine3), DefaultTCPPort)
                _PortDescription = s.ToString
                s = Nothing
            End If
            Return _PortDescription
        End Get
    End Property

    ''' <summary>
    ''' 524288 bytes is 512 KiB.
    ''' </summary>
    Public ReadOnly Property DefaultMaxBuffSize() As Integer
        Get
            Return 524288
        End Get
    End Property
    ''' <summary>
    ''' 8388608 bytes is 8 MiB.
    ''' </summary>
    Public ReadOnly Property DefaultIOMaxBuffSize() As Integer
        Get
            Return 8388608
        End Get
    End Property

End Class
