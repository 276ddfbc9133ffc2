Imports SPIStdBaseLib
Imports SPIStdBaseLib.SPIBase
Imports SPIStdBaseLib.SPIEventLog
Imports SPIStdBaseLib.SPIFileStream
Imports SPIStdBaseLib.SPIString
Imports SPIStdBaseWLib
Imports SPIStdBaseWLib.SPIRegistry
Imports SPIStdEnumLib
Imports SPILicenseLib.LicensingOptIns
Imports SPIStdBaseLib.SPIException
Imports SPIDBLib.SPIAdoNet

Partial Public Class SPIComConfig
    Implements IDisposable

#Region " SPIComConfigDB Data "

#End Region

#Region " Update a configuration to the local config "

    ''' -------------------------------------------------------------------------------------------
    ''' <summary>
    '''   Update a configuration from a DB to the next configuration in the local memory config
    '''   DB.
    ''' </summary>
    ''' <param name="DBUpdates">
    '''   Updates for a complete Null DB configuration consisting of one PrimayServer, one
    '''   SecondaryServer, one ControlCenter, plus ServiceConfig and AgentConfig rows for all
    '''   agents and connections.
    ''' </param>
    ''' <param name="IsImported">
    '''   True if we are importing updates from another config DB. False if we are generating
    '''   the configuration updates to send to another config DB.
    ''' </param>
    ''' <param name="NewItems">
    '''   Returns names of new items from the update ordered: ServiceConfig name, Actor name
    '''   strings.
    ''' </param>
    ''' <returns>True if it succeeds.</returns>
    ''' <remarks>MT Safe.</remarks>
    ''' -------------------------------------------------------------------------------------------
    Public Overloads Function UpdateConfiguration(ByVal DBUpdates As DBAgentConfig, ByVal IsImported As Boolean _
        , ByRef NewItems As List(Of String)) As Boolean

        Dim Success As Boolean = False
        ' NewItems is always replaced. On the early False return it is empty, and after an
        ' exception it holds whatever was added before the failure.
        NewItems = New List(Of String)

        Dim SPIEnterCookie As Integer
        Try
            SPIEnterCookie = cSPI.SPIEnter("SPIComConfig.UpdateConfiguration", EnterExitTraceLevels.Normal)

            ' The write lock covers the whole merge, the logging and AcceptChanges, so code taking
            ' s_LockDBAndConfig never sees a half-merged config.
            Using SPIReaderWriterWait.CreateWriteLock(s_LockDBAndConfig)

                If (cSPI.cSPILog.LogIsActive) Then
                    ' Format: Events based so that it only takes one log line to
                    ' Copy objects from active DB to config to generate the diff file.
                    If (cSPI.DebugMode OrElse m_TraceConfigChanges OrElse (cSPI.cSPILog.DetailLevel And EventLogDetailLevels.ConfigSetting) <> 0) Then
                        cSPI.cSPILog.InsertMsg($"IsImported={IsImported}, DBUpdates: " & Environment.NewLine _
                        & DisplayDatasetRows(DBUpdates, True), True, True)
                    End If
                End If

                ValidateConfigDB(DBUpdates)

                ' Does this configuration contain a service config associated with this
                ' local computer?
                ' This may happen when a the config from a new computer is imported.
                ' When it does, skip getting the local SerevrId as the actors will still be associated 
                ' by computer name rather than Id as the next step.
                Dim LocalServerIdInUpdate As Guid = (From s As DBAgentConfig.ServiceConfigsRow In DBUpdates.ServiceConfigs
                                                     Where s.ComputerName.ToUpperInvariant = MachineName.LocalMachine.ComputerNameUpper
                                                     Select s.ServiceConfigId).FirstOrDefault

                ' Add the service config associated with the local machine, if any, to the 
                ' config that is being computed, if not already present.
                ' Map the key for the UPDATE ServiceConfigID to the ServiceConfigID in the
                ' config DB.
                Dim LocalServiceConfig As List(Of DBAgentConfig.ServiceConfigsRow) = (From s As DBAgentConfig.ServiceConfigsRow _
                                                        In DBUpdates.ServiceConfigs
                                                        Where s.ServiceConfigId = LocalServerIdInUpdate
                                                        Select s).ToList

                ' If no update row names the local computer, LocalServerIdInUpdate is Guid.Empty
                ' and this list is normally empty, so the call returns False with nothing merged.
                ' The Using and Finally still release the lock and pair the trace exit.
                If (LocalServiceConfig.Count = 0) Then
                    Return Success
                End If

                ' Keys are update ServiceConfigIds and values are config IDs. Every row in
                ' LocalServiceConfig has the same ID, so a second such row makes the Add at the
                ' end of the loop throw.
                Dim SvcCfgIdMap As New Dictionary(Of Guid, Guid)
                ' This is a pragmatic way of constructing the actor rows for this machine in the
                ' server configuration. If ServiceConfigIDs do not map, i.e. this is all hand made,
                ' every thing may be mapped by ComputerName correctly.
                For Each ServiceConfig As DBAgentConfig.ServiceConfigsRow In LocalServiceConfig
                    Dim LocalServiceConfigUpdateName As String = ServiceConfig.ComputerName.ToUpperInvariant

                    ' Note, IPAddresses, Domain names may not be set since DNS may not yet
                    ' contain all portions of the name these may be set in:
                    ' CFMGetServerIPAddresses, MachineName.NetworkName
                    ' Add the local ServiceConfig to the DBServerConfig StateTables, if not
                    ' already included, and add the Actor configuration.
                    ' Primary Server must have ServiceConfig and ACtor configuration
                    ' It will also have a control center, but this is special.
                    Dim LocalServiceConfigInConfig As DBAgentConfig.ServiceConfigsRow _
                        = (From s As DBAgentConfig.ServiceConfigsRow In s_DBConfig.ServiceConfigs
                            Where s.ComputerName.ToUpperInvariant = LocalServiceConfigUpdateName
                            Select s).FirstOrDefault
                    If (LocalServiceConfigInConfig Is Nothing) Then
                        ' Add the config according the Primary Servers computer name
                        NewItems.Add(LocalServiceConfigUpdateName)
                        LocalServiceConfigInConfig = s_DBConfig.ServiceConfigs.NewServiceConfigsRow()
                        With LocalServiceConfigInConfig
                            .AgentOptions = ServiceConfig.AgentOptions
                            .AlterDate = ServiceConfig.AlterDate
                            .AlterUser = ServiceConfig.AlterUser
                            .CertFindType = ServiceConfig.CertFindType
                            .CertMatchValue = ServiceConfig.CertMatchValue
                            .ComputerName = ServiceConfig.ComputerName
                            ' The added row is stamped with this DB's GUID rather than the source
                            ' DB's. It keeps the update's ServiceConfigId, so the map entry made
                            ' below is an identity mapping for new rows.
                            .DBGUID = s_DBGuid
                            .Flags = ServiceConfig.Flags
                            If (IsImported = True) Then
                                ' Clear LOCALONLY flag
                                .Flags = (.Flags Or 512) And (Not MFTEnums.Server_ServiceConfigsFlags.ServiceConfigsFlag_Local)
                            End If
                            .MaxDiskBusy = ServiceConfig.MaxDiskBusy
                            .MaxFileCopies = ServiceConfig.MaxFileCopies
                            .SendIPAddress = ServiceConfig.SendIPAddress
                            ' ServerId and SID are set to 0 and an empty string rather than copied
                            ' from the update.
                            .ServerId = 0
                            .ServiceConfigId = ServiceConfig.ServiceConfigId
                            .SID = ""
                            .DestLimitBytesPerMS = ServiceConfig.DestLimitBytesPerMS
                            .SystemLimitBytesPerMS = ServiceConfig.SystemLimitBytesPerMS
                            .SystemLimitPercentOfNet = ServiceConfig.SystemLimitPercentOfNet
                            .TimeoutSeconds = ServiceConfig.TimeoutSeconds
                            .TracePath = ServiceConfig.TracePath
                            .VersionMajor = ServiceConfig.VersionMajor
                            .VersionMinor = ServiceConfig.VersionMinor
                            s_DBConfig.ServiceConfigs.AddServiceConfigsRow(LocalServiceConfigInConfig)
                            If (cSPI.cSPILog.LogIsActive) Then
                                cSPI.cSPILog.InsertMsg("Added ServiceConfig:" & Environment.NewLine _
                                            & DisplayRow(s_DBConfig.ServiceConfigs, LocalServiceConfigInConfig), _
                                True, True)
                            End If
                        End With

                        ' There may not yet be an Actor configuration associated with the local
                        ' ServiceConfigRow record added above. When the local agent is configured by the 
                        ' pull the configuration from the primary server the Actor configuration may be missing.
                        ' Map the update ServiceConfigID to the config ServiceConfigID for the use of
                        ' AgentConfig updates below, that also, if needed, add a record for
                        ' the local agent.
                    Else
                        With LocalServiceConfigInConfig
                            ' An existing row is only ever given flag 128 here and never loses it.
                            ' None of its other columns are touched.
                            If ((.Flags And 128) = 0) _
                                AndAlso ((ServiceConfig.Flags And 128) <> 0) Then
                                ' This affects change from non imported to imported
                                .Flags = .Flags Or 128
                                ' An existing entry that becomes imported is reported in NewItems
                                ' as well.
                                NewItems.Add(LocalServiceConfigUpdateName)
                                If (cSPI.cSPILog.LogIsActive) Then
                                    cSPI.cSPILog.InsertMsg("Updated ServiceConfig:" & Environment.NewLine _
                                                & DisplayRow(s_DBConfig.ServiceConfigs, LocalServiceConfigInConfig) _
                                    , True, True)
                                End If
                            End If

                        End With
                    End If


                    ' Always map the SvcCfgId in the update data set to the proper one in the
                    ' configuration DB
                    SvcCfgIdMap.Add(ServiceConfig.ServiceConfigId _
                        , LocalServiceConfigInConfig.ServiceConfigId)
                Next

                ' Lookup the config DB ServiceConfigId corresponding to the ServiceConfigID event 
                ' it is not mapped.
                Dim NewLocalServiceConfigId As Guid = Guid.Empty
                ' Past the early return, every pass of the loop above added LocalServerIdInUpdate
                ' as a key, so this lookup finds it.
                If (SvcCfgIdMap.ContainsKey(LocalServerIdInUpdate)) Then
                    NewLocalServiceConfigId = SvcCfgIdMap(LocalServerIdInUpdate)
                End If

                If (cSPI.cSPILog.LogIsActive) Then
                    cSPI.cSPILog.InsertMsg($"LocalServerIdInUpdate={LocalServerIdInUpdate}, NewLocalServiceConfigId={NewLocalServiceConfigId}", True, True)
                End If

                ' Update the AgentConfig table
                Dim AgentConfigIdMap As New Dictionary(Of Guid, Guid)
                ' AgentConfigIdMap spans all service config rows. A repeated AgentConfigId in the
                ' update makes its Add throw and ends in the Catch.
                For Each ServiceConfig As DBAgentConfig.ServiceConfigsRow In LocalServiceConfig

                    Dim LocalComputerName = ServiceConfig.ComputerName.ToUpperInvariant
                    ' This lookup cannot miss, because the first loop mapped every row of
                    ' LocalServiceConfig.
                    Dim LocalServiceConfigIdNew = SvcCfgIdMap(ServiceConfig.ServiceConfigId)

                    ' Add all agents to the configuration of this ServiceConfig from the update set.
                    Dim AgentConfigList As List(Of DBAgentConfig.AgentConfigsRow) = (From a As DBAgentConfig.AgentConfigsRow _
                                                In DBUpdates.AgentConfigs
                                            Where a.ServiceConfigId = ServiceConfig.ServiceConfigId
                                            Select a).ToList
                    For Each AgentConfig As DBAgentConfig.AgentConfigsRow In AgentConfigList
                        ' When a service config has more than one agent in the update, only agents
                        ' flagged UseForConfiguration are merged. The rest never reach
                        ' AgentConfigIdMap, so connections routed through them are skipped below.
                        If (AgentConfigList.Count <= 1 OrElse (AgentConfig.Flags And MFTEnums.AgentConfig_Flags.UseForConfiguration) <> 0) Then
                            ' Verify the Port Number IF it does not need to be done now.
                            Dim ActorPortNumber As Integer = AgentConfig.PortNumber
                            ' Port 0 and encryption type 0 stand for the defaults, on both sides of the
                            ' match below. A newly added row still stores the update's raw values.
                            If (ActorPortNumber = 0) Then
                                ActorPortNumber = DefaultTCPPort
                            End If

                            Dim EncryptionType As Integer = AgentConfig.EncryptionType
                            If (EncryptionType = 0) Then
                                EncryptionType = ConnectionConfig.DefaultEncryptionType
                            End If

                            ' Add or Update AgentConfig in the config DB
                            ' AgentConfig are now both TCP and Database, SharedFolder, etc.
                            Dim AgentConfigInConfig As DBAgentConfig.AgentConfigsRow _
                                = (From a As DBAgentConfig.AgentConfigsRow In s_DBConfig.AgentConfigs
                                   Where a.ServiceConfigId = LocalServiceConfigIdNew _
                                       AndAlso If(a.PortNumber = 0, DefaultTCPPort, a.PortNumber) = ActorPortNumber _
                                       AndAlso If(a.EncryptionType = 0, CInt(ConnectionConfig.DefaultEncryptionType), a.EncryptionType) = EncryptionType
                                   Select a).FirstOrDefault
                            ' An existing agent is found by service config, port and encryption
                            ' type, not by AgentConfigId, so the update may carry a different ID
                            ' for the same agent.
                            If (AgentConfigInConfig Is Nothing) Then
                                AgentConfigInConfig = s_DBConfig.AgentConfigs.NewAgentConfigsRow
                                With AgentConfigInConfig
                                    .AccessName = AgentConfig.AccessName
                                    ' Keeps the update's AgentConfigId, so a new row maps to
                                    ' itself in AgentConfigIdMap.
                                    .AgentConfigId = AgentConfig.AgentConfigId
                                    .AlterDate = AgentConfig.AlterDate
                                    .AlterUser = AgentConfig.AlterUser
                                    .BindingType = AgentConfig.BindingType
                                    .EncryptionType = AgentConfig.EncryptionType
                                    .Flags = AgentConfig.Flags
                                    If (IsImported = True) Then
                                        ' Clear LOCALONLY flag
                                        .Flags = (.Flags Or 8) And (Not 16)
                                    End If
                                    .LimitBytesPerMS = AgentConfig.LimitBytesPerMS
                                    .LimitPercentOfNet = AgentConfig.LimitPercentOfNet
                                    .PortNumber = AgentConfig.PortNumber
                                    .ProductId = 0
                                    .ServiceConfigId = LocalServiceConfigIdNew
                                    .TimeoutSeconds = AgentConfig.TimeoutSeconds
                                    s_DBConfig.AgentConfigs.AddAgentConfigsRow(AgentConfigInConfig)

                                    If (cSPI.cSPILog.LogIsActive) Then
                                        cSPI.cSPILog.InsertMsg("Added AgentConfig:" & Environment.NewLine _
                                                    & DisplayRow(s_DBConfig.AgentConfigs, AgentConfigInConfig), _
                                                                True, True)
                                    End If
                                End With
                            Else
                                ' Entry exists in config already.
                                With AgentConfigInConfig

                                    ' Update values for AgentConfig in the config DB.
                                    If (AgentConfig.AlterDate > .AlterDate) Then
                                        ' Only a strictly newer AlterDate overwrites. PortNumber,
                                        ' EncryptionType, BindingType and ServiceConfigId stay as
                                        ' they are. Flags are copied as-is, so the 8/16 adjustment
                                        ' applies only to added rows. Taking the update's
                                        ' AgentConfigId here means the map entry below then points
                                        ' to that ID, while an older update maps to the existing
                                        ' row's ID.
                                        .AccessName = AgentConfig.AccessName
                                        .AgentConfigId = AgentConfig.AgentConfigId
                                        .AlterDate = AgentConfig.AlterDate
                                        .AlterUser = AgentConfig.AlterUser
                                        .Flags = AgentConfig.Flags
                                        .LimitBytesPerMS = AgentConfig.LimitBytesPerMS
                                        .LimitPercentOfNet = AgentConfig.LimitPercentOfNet
                                        .TimeoutSeconds = AgentConfig.TimeoutSeconds

                                        If (cSPI.cSPILog.LogIsActive) Then
                                            cSPI.cSPILog.InsertMsg("Updated AgentConfig:" & Environment.NewLine _
                                                        & DisplayRow(s_DBConfig.AgentConfigs, AgentConfigInConfig), _
                                                True, True)
                                        End If
                                    End If
                                End With
                            End If

                            ' Map the AgentConfigID in the update set to the ID in the
                            ' configuration DB.
                            AgentConfigIdMap.Add(AgentConfig.AgentConfigId, AgentConfigInConfig.AgentConfigId)
                        End If
                    Next

                    ' No need to add remaining connections if there is no local service config.
                    If (NewLocalServiceConfigId <> Guid.Empty) Then

                        ' Update the ConnectionTable in the config DB. In placing all rows of from the update 
                        ' DB that have the local ServiceConfigId as the RouteServiceConfigId or DestServiceConfigId
                        ' into the config DB, we assure that all connection contain database paths to or from
                        ' the local computer.

                        ' Get connections from the DB update object of all connections UP the hierarchy 
                        ' i.e. THAT ROUTE THROUGH THE LOCAL COMPUTER using the RouteServiceConfigId.
                        Dim ConnectionListUpTree As List(Of DBAgentConfig.AgentConnectionsRow) = (From c As DBAgentConfig.AgentConnectionsRow In DBUpdates.AgentConnections
                                                    Where c.RouteServiceConfigId = ServiceConfig.ServiceConfigId
                                                        Select c).ToList
                        ' Only connections where the local service config is the route or the
                        ' destination are picked up. Those where it is only the source are not.
                        Dim ConnectionListDownTree As List(Of DBAgentConfig.AgentConnectionsRow) = (From c As DBAgentConfig.AgentConnectionsRow In DBUpdates.AgentConnections
                                                Where c.DestServiceConfigId = ServiceConfig.ServiceConfigId
                                                            Select c).ToList

                        ' Merge both lists without duplicates.
                        For Each Connection As DBAgentConfig.AgentConnectionsRow In ConnectionListDownTree
                            ' DataRow does not override Equals, so Contains matches the same row
                            ' object. A connection that both routes through and ends at the local
                            ' service config is merged once.
                            If (Not ConnectionListUpTree.Contains(Connection)) Then
                                ConnectionListUpTree.Add(Connection)
                            End If
                        Next

                        ' Add or update each connection whose route agent is mapped in the config DB.
                        For Each Connection As DBAgentConfig.AgentConnectionsRow In ConnectionListUpTree
                            If (AgentConfigIdMap.ContainsKey(Connection.RouteAgentConfigId)) Then
                                ' These lookups need the connection's DestServiceConfigId and
                                ' RouteServiceConfigId to be keys of SvcCfgIdMap, which holds only
                                ' the local service config IDs. A missing key throws
                                ' KeyNotFoundException and ends in the Catch.
                                Dim DestServiceConfigIdInConfig As Guid = SvcCfgIdMap(Connection.DestServiceConfigId)
                                Dim RouteServiceConfigIdInConfig As Guid = SvcCfgIdMap(Connection.RouteServiceConfigId)
                                Dim RouteAgentConfigIdInConfig As Guid = AgentConfigIdMap(Connection.RouteAgentConfigId)

                                ' The match uses source, destination, route service config and
                                ' route agent, all as config IDs. The source is always the local
                                ' service config, whatever the update row holds.
                                Dim ConnectionInConfig As DBAgentConfig.AgentConnectionsRow _
                                    = (From c As DBAgentConfig.AgentConnectionsRow In s_DBConfig.AgentConnections
                                       Where c.SourceServiceConfigId = NewLocalServiceConfigId _
                                           AndAlso c.DestServiceConfigId = DestServiceConfigIdInConfig _
                                           AndAlso c.RouteServiceConfigId = RouteServiceConfigIdInConfig _
                                           AndAlso c.RouteAgentConfigId = RouteAgentConfigIdInConfig
                                       Select c).FirstOrDefault
                                If (ConnectionInConfig Is Nothing) Then
                                    ConnectionInConfig = s_DBConfig.AgentConnections.NewAgentConnectionsRow()
                                    ConnectionInConfig.AccessName = Connection.AccessName
                                    ConnectionInConfig.AlterDate = Connection.AlterDate
                                    ConnectionInConfig.BestBytesPerMS = Connection.BestBytesPerMS
                                    ConnectionInConfig.Compression = Connection.Compression
                                    ConnectionInConfig.ConnectionId = Connection.ConnectionId
                                    ConnectionInConfig.DestServiceConfigId = DestServiceConfigIdInConfig
                                    ConnectionInConfig.Flags = Connection.Flags
                                    ConnectionInConfig.Latency = Connection.Latency
                                    ConnectionInConfig.LimitBytesPerMS = Connection.LimitBytesPerMS
                                    ConnectionInConfig.LimitPercentOfNet = Connection.LimitPercentOfNet
                                    ConnectionInConfig.PerformanceTestDate = Connection.PerformanceTestDate
                                    ConnectionInConfig.Priority = Connection.Priority
                                    ConnectionInConfig.RouteAgentConfigId = RouteAgentConfigIdInConfig
                                    ConnectionInConfig.RouteServiceConfigId = RouteServiceConfigIdInConfig
                                    ConnectionInConfig.SendIPAddress = Connection.SendIPAddress
                                    ConnectionInConfig.SourceServiceConfigId = NewLocalServiceConfigId
                                    ConnectionInConfig.TimeoutSeconds = Connection.TimeoutSeconds
                                    If (cSPI.cSPILog.LogIsActive) Then
                                        cSPI.cSPILog.InsertMsg("Added AgentConnection:" & Environment.NewLine _
                                                    & DisplayRow(s_DBConfig.AgentConnections, ConnectionInConfig), _
                                                    True, True)
                                    End If
                                    s_DBConfig.AgentConnections.AddAgentConnectionsRow(ConnectionInConfig)
                                ElseIf (Connection.AccessName.ToUpperInvariant <> ServiceConfig.ComputerName.ToUpperInvariant) _
                                    OrElse (Connection.AlterDate > ConnectionInConfig.AlterDate) Then
                                    ' Runs when the update row is newer, and also when its
                                    ' AccessName differs from the local computer name even if it
                                    ' is not newer. BestBytesPerMS, PerformanceTestDate,
                                    ' SendIPAddress and the ID columns are left unchanged.
                                    ConnectionInConfig.AccessName = Connection.AccessName
                                    ConnectionInConfig.AlterDate = Connection.AlterDate
                                    ConnectionInConfig.Compression = Connection.Compression
                                    ConnectionInConfig.Flags = Connection.Flags
                                    ConnectionInConfig.Latency = Connection.Latency
                                    ConnectionInConfig.LimitBytesPerMS = Connection.LimitBytesPerMS
                                    ConnectionInConfig.LimitPercentOfNet = Connection.LimitPercentOfNet
                                    ConnectionInConfig.Priority = Connection.Priority
                                    ConnectionInConfig.TimeoutSeconds = Connection.TimeoutSeconds
                                    If (cSPI.cSPILog.LogIsActive) Then
                                        cSPI.cSPILog.InsertMsg("Updated AgentConnection:" & Environment.NewLine _
                                                    & DisplayRow(s_DBConfig.AgentConnections, ConnectionInConfig), _
                                                    True, True)
                                    End If
                                End If
                            End If
                        Next
                    End If
                Next

                Success = True

                ' Reached only when both loops finish. If an exception occurs first, this is
                ' skipped, and rows added or changed before the failure stay in s_DBConfig with
                ' their Added or Modified state.
                s_DBConfig.AcceptChanges()

                ' NOTE THIS OUTER IF MUST ALWAYS AGREE WITH DETAIL FROM THE LOG ENTRY ABOVE.
                If (cSPI.cSPILog.LogIsActive) Then
                    ' Format: Events based so that it only takes one log line to
                    ' Copy objects from active DB to config to generate the diff file.
                    If (cSPI.DebugMode OrElse m_TraceConfigChanges OrElse (cSPI.cSPILog.DetailLevel And EventLogDetailLevels.ConfigSetting) <> 0) Then
                        cSPI.cSPILog.InsertMsg("Updated configuration dataset: " & Environment.NewLine _
                            & DisplayDatasetRows(s_DBConfig, True),
                            True, True)
                    End If
                End If
            End Using

        Catch GeneralException As Exception
            ' Success is set only after both merge loops, so if SPI_AssertErrAttach returns,
            ' the call returns False.
            SPI_AssertErrAttach(GeneralException, "", "")
        Finally
            ' Runs on every exit, including the early return, so each SPIEnter is matched by
            ' one SPIExit.
            cSPI.SPIExit(SPIEnterCookie)
        End Try

        Return Success
    End Function

#End Region

End Class
