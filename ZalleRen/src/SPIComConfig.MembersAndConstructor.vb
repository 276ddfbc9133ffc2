Partial Public Class SPIComConfig
    Implements IDisposable
#Region "Private and public members, constructor"
#Region "Private members"

    Private m_TraceConfigChanges As Boolean = True
    Private _ServiceName_FileIOService As String = "FileIOService"

    Private _ServiceName_UdpFileIOService As String = "UdpFileIOService"

    Private _ServiceName_JrnlService As String = "SPIFileJrnl"


    Private _ServiceName_StatusService As String = "SPIStatus"


    Private _ServiceName_HubService As String = "SPIHub"

    ''' <summary>
    ''' Recursion is supported so that a thread already holding this lock can enter other members
    ''' that take it again.
    ''' </summary>
    Friend s_LockDBAndConfig As New SPIStdBaseLib.SPIReaderWriterLockSlim("s_LockDBAndConfig", Threading.LockRecursionPolicy.SupportsRecursion)
    ''' <summary>
    ''' Keys ignore case, so computer names differing only in case share one entry.
    ''' </summary>
    Friend s_ServiceConfigs As New System.Collections.Generic.Dictionary(Of String, ServiceConfig)(256, StringComparer.OrdinalIgnoreCase) ' Knows computer, services and mappings 
    Private m_ComputerConfigs As New System.Collections.Generic.Dictionary(Of String, ComputerConfig)(256, StringComparer.OrdinalIgnoreCase) ' Knows all computers in the network

    Friend s_DBGuid As Guid = Guid.Empty ' Guid of database which is currently loaded

#End Region ' Private members

#Region "Properties"

    ''' <summary>
    ''' Update the currently loaded database with changes made on another computer. 
    ''' Updates are received via web services through ReceiveRemoteDBChanges().
    ''' </summary>
    ''' <param name="ForDBGuid">Guid of the database which received changes and for which the local core must be updated accordingly.</param>
    Private Sub UpdateLocalDBFromMerge(ForDBGuid As Guid)
        Dim lEnterExitId As Integer = 0

        Try
            lEnterExitId = cSPI.SPIEnter("ServiceConfig.UpdateLocalDBFromMerge")
            ' Use old style DB without web catalog machine because in this case the new web server can run on the same machine
            ' as the DB and it is impossible to move the DB without resetting the database GUID.
            Dim clsDBConfigLocal As DBAgentConfig = CloneDBForServers(New HashSet(Of String) From {SPIStdBaseWLib.MachineName.LocalMachine.ComputerNameUpper}, ForDBGuid, True)
            ' In the new config DB, do not delete or modify the service records of other databases.
            ' s.DBGuid Is Nothing is valid if we have a new DB, no SetConfigGuid has issued and Delete DB is called.
            Dim lOtherServiceConfigs As List(Of DBAgentConfig.ServiceConfigsRow) = (From s As DBAgentConfig.ServiceConfigsRow In clsDBConfigLocal.ServiceConfigs Where s.DBGUID <> Guid.Empty Select s).ToList()
            ' CloneDBForServers has already dropped every other database with its rows (the
            ' delete cascades), so these are ForDBGuid's. Clearing DBGUID makes these cloned rows
            ' count as records of the loaded database, so they match the empty-GUID filters used
            ' after the merge.
            For Each s As DBAgentConfig.ServiceConfigsRow In lOtherServiceConfigs
                s.DBGUID = Guid.Empty
            Next
            ' In the new DB, remove records of other Databases
            Dim clsSourceDBRow As DBAgentConfig.SourceDatabasesRow = (From sRow As DBAgentConfig.SourceDatabasesRow In clsDBConfigLocal.SourceDatabases Where sRow.DBGUID <> Guid.Empty Select sRow).FirstOrDefault()
            If (clsSourceDBRow Is Nothing) _
              Then
                If cSPI.cSPILog.LogIsActive Then
                    cSPI.cSPILog.InsertMsg("No source database found. ", True)
                End If
                Exit Sub
            End If
            ' Committing first leaves the Delete below as the only pending change. The second
            ' AcceptChanges then removes the deleted row from the clone, so it cannot reach
            ' s_DBConfig through Merge.
            clsDBConfigLocal.AcceptChanges() ' Accept vbNullstring changes, start with a vbNullstring dataset (flags SourceDB and DestDB not dirty).
            clsSourceDBRow.Delete()
            clsDBConfigLocal.AcceptChanges()  ' This will call clsServiceConfig.Validate
            ' This lookup runs on s_DBConfig, not the clone. It requires the local machine's
            ' record with an empty DBGUID, and its absence aborts the merge with an exception.
            Dim lOwnServiceConfigs As DBAgentConfig.ServiceConfigsRow = (From s As DBAgentConfig.ServiceConfigsRow In s_DBConfig.ServiceConfigs Where s.ComputerName.ToUpper = SPIStdBaseWLib.MachineName.LocalMachine.ComputerNameUpper AndAlso s.DBGUID = Guid.Empty Select s).FirstOrDefault()

            If (lOwnServiceConfigs Is Nothing) Then
                Throw New ApplicationException("No ServiceConfigs record found for the local machine. ")
            End If
            ' The single own service config record must exist, but might have to be merged into the new one.
            Dim lOldOwnServiceConfig As DBAgentConfig.ServiceConfigsRow = (From s As DBAgentConfig.ServiceConfigsRow In clsDBConfigLocal.ServiceConfigs Where s.ComputerName.ToUpper = SPIStdBaseWLib.MachineName.LocalMachine.ComputerNameUpper Select s).FirstOrDefault()
            If (lOldOwnServiceConfig IsNot Nothing) Then ' Merge flags which are not stored in the new database but must be attributes of this service
                ' The clone's TracePath wins unless it is empty. Only then is the path of the
                ' current own record kept.
                If (Len(lOldOwnServiceConfig.TracePath) = 0) Then lOldOwnServiceConfig.TracePath = lOwnServiceConfigs.TracePath
                ' There are additional flags for the core which need to be merged now. Each flag which is not stored in the new database may need code here.
                lOldOwnServiceConfig.Flags = lOldOwnServiceConfig.Flags Or (lOwnServiceConfigs.Flags And SPIStdEnumLib.ServiceFlagValues.SuppressWatchdogMonitoring)
            End If

            ' A new database is being established for the first time. Add the records which belong to the database, not to the server itself
            Dim SDB As DBAgentConfig.SourceDatabasesRow = (From d As DBAgentConfig.SourceDatabasesRow In s_DBConfig.SourceDatabases Where d.DBGUID = Guid.Empty Select d).FirstOrDefault()
            ' A row with an empty DBGUID must exist in s_DBConfig at this point. It is removed so
            ' that the source row merged from the clone takes its place.
            SDB.Delete()
            s_DBConfig.AcceptChanges()

            If cSPI.cSPILog.LogIsActive Then
                ' m_TraceConfigChanges starts as True, so both dataset dumps are written whenever
                ' logging is active.
                If cSPI.DebugMode OrElse m_TraceConfigChanges OrElse ((cSPI.cSPILog.DetailLevel And SPIBase.EventLogDetailLevels.ConfigSetting) <> 0) Then
                    cSPI.cSPILog.InsertMsg("Clone before merge of local config: " + Environment.NewLine + SPIDBLib.SPIAdoNet.DisplayDatasetRows(clsDBConfigLocal, True), True, True)
                    cSPI.cSPILog.InsertMsg("s_DBConfig before merge of local config: " + Environment.NewLine + SPIDBLib.SPIAdoNet.DisplayDatasetRows(s_DBConfig, True), True, True)
                End If
            End If

            ' Merge matches rows by primary key and overwrites existing ones. The following
            ' AcceptChanges keeps the merged rows from counting as pending changes before the XML
            ' file is written.
            s_DBConfig.Merge(clsDBConfigLocal)
            s_DBConfig.AcceptChanges()
            RemoveObsoleteServiceConfigClasses()
            WriteXMLDatabase()
        Catch ex As Exception
            SPI_AssertErrAttach(ex)
            Throw
        Finally
            cSPI.SPIExit(lEnterExitId)
        End Try
    End Sub


    Public Function ServiceConfigList() As List(Of ServiceConfig)
        Dim l As New List(Of ServiceConfig)
        Dim lEnterExitId As Integer = 0

        Try
            lEnterExitId = cSPI.SPIEnter("SPIComConfig.ServiceConfigList")
            ' Build HashTable on first call
            Using lw As SPIStdBaseLib.SPIReaderWriterWait = SPIStdBaseLib.SPIReaderWriterWait.CreateWriteLock(s_LockDBAndConfig)
                For Each s As DBAgentConfig.ServiceConfigsRow In s_DBConfig.ServiceConfigs.Rows
                    Dim clsCfg As ServiceConfig = Nothing
                    Dim strComputerNameUpper As String = s.ComputerName.ToUpperInvariant
                    ' Only rows of the loaded database (empty GUID) or of RemoteDBGuid are listed.
                    If ((s.DBGUID = Guid.Empty) OrElse (s.DBGUID = Me.RemoteDBGuid)) Then
                        ' For the Hub product category, only rows with flag 128 set are included.
                        If (cSPI.ProductCategory <> SPIStdBaseLib.SPIBase.ProductCategories.Hub) OrElse ((s.Flags And 128) <> 0) Then
                            ' Configs are cached per upper-cased computer name. A second matching
                            ' row for the same computer returns the cached object, which is listed
                            ' only once.
                            If (Not s_ServiceConfigs.TryGetValue(strComputerNameUpper, clsCfg)) Then
                                clsCfg = New ServiceConfig(s, Me)
                                s_ServiceConfigs.Add(strComputerNameUpper, clsCfg)
                                clsCfg.BuildDestinationConfigs(True)
                                clsCfg.LoadOutboundConnections()
                                If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg(clsCfg.ToString, True)
                            End If
                            If Not l.Contains(clsCfg) Then l.Add(clsCfg)
                        End If
                    End If
                Next
                ' Building destination configs may modify the dataset, and any such change is
                ' persisted while still under the write lock.
                If (s_DBConfig.HasChanges()) Then WriteXMLDatabase()
            End Using
            Exit Try
        Catch ex As Exception
            SPI_AssertErrAttach(ex)
            Throw
        Finally
            cSPI.SPIExit(lEnterExitId)
        End Try
        Return l
    End Function

    Public ReadOnly Property DBHasChanges() As Boolean
        Get
            Dim flg As Boolean

            Using lw As SPIStdBaseLib.SPIReaderWriterWait = SPIStdBaseLib.SPIReaderWriterWait.CreateReadLock(s_LockDBAndConfig)
                flg = s_DBConfig.HasChanges()
            End Using
            Return flg
        End Get
    End Property

    ''' <summary>
    ''' Check if a computer with this computer name already exists
    ''' </summary>
    Public Function ComputerAlreadyDefined(ByVal NewComputerName As String) As Boolean
        Dim lEnterExitId As Integer = 0
        Dim res As Boolean = False
        Try
            lEnterExitId = cSPI.SPIEnter("SPIComConfig.ComputerAlreadyDefined")
            Using lw As SPIStdBaseLib.SPIReaderWriterWait = SPIStdBaseLib.SPIReaderWriterWait.CreateReadLock(s_LockDBAndConfig)
                ' As in the other lookups, the names are compared upper-cased.
                ' If no row matches, FirstOrDefault yields False.
                res = (From s As DBAgentConfig.ServiceConfigsRow In s_DBConfig.ServiceConfigs Where s.ComputerName.ToUpperInvariant = NewComputerName.ToUpperInvariant Select True).FirstOrDefault()
            End Using
            Exit Try
        Catch ex As Exception
            SPI_AssertErrAttach(ex)
            Throw
        Finally
            cSPI.SPIExit(lEnterExitId)
        End Try
        Return res
    End Function

    ''' <summary>
    ''' Check if a connection of the local computer is routed via a service other than its destination
    ''' </summary>
    Public Function NeedRoutingService() As Boolean
        Dim lEnterExitId As Integer = 0
        Dim flgNeedRouting As Boolean = False

        Try
            lEnterExitId = cSPI.SPIEnter("SPIComConfig.NeedRoutingService")
            Using lw As SPIStdBaseLib.SPIReaderWriterWait = SPIStdBaseLib.SPIReaderWriterWait.CreateReadLock(s_LockDBAndConfig)
                ' True if any connection starting on the local machine has a route service that
                ' differs from its destination. With no such connection, the result is False.
                flgNeedRouting = (From c In s_DBConfig.AgentConnections Join s In s_DBConfig.ServiceConfigs On c.SourceServiceConfigId Equals s.ServiceConfigId Where s.ComputerName.ToUpperInvariant = SPIStdBaseWLib.MachineName.LocalMachine.ComputerNameUpper _
                    AndAlso (c.DestServiceConfigId <> c.RouteServiceConfigId) Select True).FirstOrDefault()
            End Using
            Exit Try
        Catch ex As Exception
            SPI_AssertErrAttach(ex)
            Throw
        Finally
            cSPI.SPIExit(lEnterExitId)
        End Try

        Return flgNeedRouting
    End Function


    ''' <summary>
    ''' Any IP address for Route or Dest programs can be defined
    ''' (DestIPAddress), from which the InComFileAgent.Senders are
    ''' copied to the service config via the service ComConfig GUI. 
    ''' See SPIComConfig.CreateOrUpdateInboundFileConfig.
    ''' If a program receives files from character mode service programs,
    ''' these custom senders IP addresses also need to be defined in this
    ''' config.
    ''' </summary>
    ''' <param name="MachineName">Name of the local or remote machine where IPAddress arrived</param>
    ''' <param name="SendersIPAddress">The IP address of the program which started TCP/IP connection to our file or command server</param>
    Public Sub ValidateSendersIPAddress(ByVal MachineName As String, SendersIPAddress As String)
        ' An empty or Nothing sender address is always accepted.
        If (Len(SendersIPAddress) = 0) Then Exit Sub ' Programs administered outside SPI may not have senders.
        MachineName = MachineName.ToUpperInvariant
        ' This may create a service config for MachineName as a side effect. Its senders are
        ' matched by string equality once the spaces around each are trimmed.
        Dim ServerSenders As String() = FindOrCreateServiceConfig(MachineName, "", SPIStdEnumLib.MFTEnums.AgentConfig_Flags.ListenPort, SPIStdEnumLib.MFTEnums.BindingTypes.NetTcp, SPIStdEnumLib.MFTEnums.EncryptionTypes.PlainText, 0, SPIStdEnumLib.MFTEnums.Server_ServiceConfigsFlags.None).SendIPAddresses
        For Each s As String In ServerSenders
            If (SendersIPAddress = s.Trim) Then Exit Sub
        Next
        ' fix in the program config mask
        FindOrCreateServiceConfig(SPIStdBaseWLib.MachineName.LocalMachine.ComputerNameUpper, "", SPIStdEnumLib.MFTEnums.AgentConfig_Flags.ListenPort, SPIStdEnumLib.MFTEnums.BindingTypes.NetTcp, SPIStdEnumLib.MFTEnums.EncryptionTypes.PlainText, 0, SPIStdEnumLib.MFTEnums.Server_ServiceConfigsFlags.None)

        Using lw As SPIStdBaseLib.SPIReaderWriterWait = SPIStdBaseLib.SPIReaderWriterWait.CreateReadLock(s_LockDBAndConfig)
            ' These are the senders of every connection routed through MachineName. Each value may
            ' hold several comma-separated addresses.
            Dim lSendersFromConnections As List(Of String) = (From c In s_DBConfig.AgentConnections
                              Join s In s_DBConfig.ServiceConfigs On c.RouteServiceConfigId Equals s.ServiceConfigId
                              Where s.ComputerName.ToUpperInvariant = MachineName
                              Select c.SendIPAddress).ToList()
            ' A server with no senders configured and no routed connections accepts any client.
            If (ServerSenders.Count() = 0 AndAlso lSendersFromConnections.Count = 0) Then Exit Sub ' Tcp socket servers without defined senders allow any client, for backward compat
            For Each strSenders As String In lSendersFromConnections
                ' Parts are trimmed, so in "a, b" the second address matches as "b".
                For Each strIP As String In strSenders.Split(","c)
                    If (strIP.Trim = SendersIPAddress) Then Exit Sub
                Next
            Next
        End Using
        ' Reached only when the address matched neither the server's senders nor any routed
        ' connection's senders.
        Throw New SPIStdBaseLib.SPIException(cSPI, Nothing, 0,
          String.Format(SPI_Msg(6962), SPIStdBaseWLib.MachineName.LocalMachine.ComputerName, MachineName, SendersIPAddress),
          SPIStdBaseLib.SPIBase.EventSeverity.Error _
        , CType(147, SPIStdBaseLib.SPIBase.EventCategory))
    End Sub
#End Region ' Properties

#Region "Constructor"

    Private _ProductId As SPIStdBaseLib.SPIBase.ProductIds
    Public Property ProductId() As SPIStdBaseLib.SPIBase.ProductIds
        Get
            Return _ProductId
        End Get
        Set(value As SPIStdBaseLib.SPIBase.ProductIds)
            _ProductId = value
            ' Setting ProductId always recomputes ProductCategory, so the two cannot drift apart.
            _ProductCategory = cSPI.ProductCategoryFromId(ProductId)
        End Set
    End Property

    Private _ProductCategory As SPIStdBaseLib.SPIBase.ProductCategories
    Public ReadOnly Property ProductCategory() As SPIStdBaseLib.SPIBase.ProductCategories
        Get
            Return _ProductCategory
        End Get
    End Property

    Private _UseAllAdapters As Boolean = True

    Public Sub New(ByVal clsSPI As SPIStdBaseLib.SPIBase, Optional ByVal ProductId As SPIStdBaseLib.SPIBase.ProductIds = 0)
        ' This is assigned before Try because Finally calls cSPI.SPIExit.
        cSPI = clsSPI
        Dim lEnterExitId As Integer = 0
        Try
            lEnterExitId = cSPI.SPIEnter("SPIComConfig.New")
            cSPI.TraceDLLVersion()
            ' A ProductId of 0 means none was passed, and the component's configured id is used
            ' instead.
            If ProductId = 0 Then ' Use product Id that was assigned to currently executing SPI Component class when configured in setup
                Me.ProductId = cSPI.SPI_ProductId
            Else
                Me.ProductId = ProductId
            End If
            s_LockDBAndConfig.TraceReadLocks = False ' do not trace read locks
            s_LockDBAndConfig.TraceWriteLocks = True ' trace write locks because Lock owner is shown
            Dim lProductPrefix As String = cSPI.ProductTracePrefixFromId(Me.ProductId)
            ' The service names start unprefixed, and each instance prefixes them exactly once,
            ' here.
            _ServiceName_FileIOService = lProductPrefix + _ServiceName_FileIOService
            _ServiceName_UdpFileIOService = lProductPrefix + _ServiceName_UdpFileIOService
            _ServiceName_JrnlService = lProductPrefix + _ServiceName_JrnlService
            _ServiceName_StatusService = lProductPrefix + _ServiceName_StatusService
            _ServiceName_HubService = lProductPrefix + _ServiceName_HubService
        Catch ex As Exception
            SPI_AssertErrAttach(ex)
            Throw
        Finally
            cSPI.SPIExit(lEnterExitId)
        End Try
    End Sub


#End Region ' constructor
#End Region ' Members, properties, constructor

End Class
