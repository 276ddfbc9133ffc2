Imports SPIDBLib.SPIAdoNet
Imports SPIStdEnumLib
Imports SPIStdBaseLib
Imports SPIStdBaseWLib
Imports System.Runtime.CompilerServices
Imports System.ServiceModel
Imports System.Linq.Expressions
Imports System.IO

Partial Public Class SPIComConfig
    Implements IDisposable

#Region "Save Config, Merge Config"
    'Helper function, use when the DBConfig and DBUpdates tables are in the same format (in ConfigLib or reading db Update in SPIComConfigWS)
    ' Caller will call EndEdit after this method
    Private Function MergeExistingServiceConfig(ByVal ExistingService As ServiceConfig,
                                                ByVal TranslateUpdateDBServiceConfigIds As Dictionary(Of Guid, Guid),
                                                ByVal UpdateServerRecord As DBAgentConfig.ServiceConfigsRow,
                                                ByVal ServerNameUpper As String,
                                                ByVal DBUpdates As DBAgentConfig,
                                                ByVal ExistingServicesWithConfigUpdates As List(Of ServiceConfig)
                                                ) As Boolean
        Dim _LogId As Integer
        Dim _ret As Boolean = False
        Try
            _LogId = cSPI.SPIEnter("SPIComConfig." & System.Reflection.MethodBase.GetCurrentMethod().Name)
            Dim ConfigsToAdd As System.Collections.Generic.List(Of DBAgentConfig.AgentConfigsRow)
            Dim ExistingServiceConnectionConfigs As System.Collections.Generic.List(Of ConnectionConfig)

            Dim LocalServiceConfig = ExistingService.ServiceConfigsRow
            ' Maps the update database's ServiceConfigId to the local one so
            ' MergeOutboundConnections can rewrite connection ids. Dictionary.Add throws if this
            ' update id is already mapped, so each update service record may be merged only once
            ' per dictionary.
            TranslateUpdateDBServiceConfigIds.Add(UpdateServerRecord.ServiceConfigId, LocalServiceConfig.ServiceConfigId)
            'Insert log message at info level indicating parameters for connection
            If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg(String.Format("Updating ServiceConfig for '{0}'. ", ServerNameUpper), True)

            'Update columns on ServiceConfig
            '   Columns AlsoDatesOnly, BestBytesPerMS, DeleteCreateReadOnlyDisk, ReadBytesPerMS,
            '           TriggerThreadCount, UploadDataToDB, WriteBytesPerMS
            '   remain on ServiceRecord  for now, but will be discovered during testing of actual copies with Stream Copy Option
            '   and chanes will be logged in AgentConnections.
            Dim UpdateServiceConfigRow = UpdateServerRecord
            With LocalServiceConfig
                .AgentOptions = UpdateServiceConfigRow.AgentOptions
                .AlterDate = UpdateServiceConfigRow.AlterDate
                .AlterUser = UpdateServiceConfigRow.AlterUser
                .CertFindType = UpdateServiceConfigRow.CertFindType
                .CertMatchValue = UpdateServiceConfigRow.CertMatchValue
                .ComputerName = UpdateServiceConfigRow.ComputerName
                '********* DO NOT Update Flags except for the VersionUpdateSuccess and VersionUpdateDisabled flags for our server name.
                If UpdateServiceConfigRow.ComputerName.ToUpperInvariant = MachineName.LocalMachine.ComputerNameUpper Then
                    Const _Mask = MFTEnums.Server_ServiceConfigsFlags.VersionUpdateDisabled Or MFTEnums.Server_ServiceConfigsFlags.VersionUpdateSuccess
                    ' Take the VersionUpdateDisabled and VersionUpdateSuccess bits from the update
                    ' and keep every other local bit. For example, if the local row has
                    ' VersionUpdateSuccess set and the update row does not, the bit is cleared,
                    ' while a bit outside the mask that the update clears stays as it was here.
                    .Flags = (.Flags And (Not _Mask)) Or (UpdateServiceConfigRow.Flags And _Mask)
                Else
                    .Flags = UpdateServiceConfigRow.Flags 'Required for ServiceConfig to actvate it.
                End If
                .MaxDiskBusy = UpdateServiceConfigRow.MaxDiskBusy
                .MaxFileCopies = UpdateServiceConfigRow.MaxFileCopies
                .SendIPAddress = UpdateServiceConfigRow.SendIPAddress
                .ServerId = UpdateServiceConfigRow.ServerId
                ' SID is always cleared, not copied from the update.
                .SID = ""
                .DestLimitBytesPerMS = UpdateServiceConfigRow.DestLimitBytesPerMS
                .SystemLimitBytesPerMS = UpdateServiceConfigRow.SystemLimitBytesPerMS
                .SystemLimitPercentOfNet = UpdateServiceConfigRow.SystemLimitPercentOfNet
                .TimeoutSeconds = UpdateServiceConfigRow.TimeoutSeconds
                .TracePath = UpdateServiceConfigRow.TracePath
                .VersionMajor = UpdateServiceConfigRow.VersionMajor
                .VersionMinor = UpdateServiceConfigRow.VersionMinor
            End With
            _ret = True 'Since we made on change to DB
            ' Commits all pending changes in s_DBConfig, so the ServiceConfig edits are no longer
            ' reported as modified.
            s_DBConfig.AcceptChanges()

            'Build our lists of connections
            ConfigsToAdd = (From a In DBUpdates.AgentConfigs Where a.ServiceConfigId = UpdateServerRecord.ServiceConfigId AndAlso a.ProductId = ProductId Select a).ToList
            ' This is a snapshot, so deletes and adds below don't change the list being walked.
            ' DestinationConfigs must not be Nothing, while ListenPorts may be.
            ExistingServiceConnectionConfigs = New List(Of ConnectionConfig)(ExistingService.DestinationConfigs)
            If ExistingService.ListenPorts IsNot Nothing Then
                ExistingServiceConnectionConfigs.AddRange(ExistingService.ListenPorts)
            End If
            _ret = True 'Since we made a change to DB
            ExistingServicesWithConfigUpdates.Add(ExistingService)

            'For each agent config
            'NOTE: No support for deleting inbound connections that are in CDA update which no longer exist in actual agent config since we don't have a flag on CDA records
            'indicating whether the entire record was deleted.
            Dim ExistingServicesConnectionConfigsIdsToBeDeleted As New List(Of Guid) 'Will delete these connections below
            For Each ExistingServiceConnectionConfig In ExistingServiceConnectionConfigs
                'Is this inbound agent config found in the update
                Dim UpdateAgentConfigRecord = (From a In ConfigsToAdd Where a.AgentConfigId = ExistingServiceConnectionConfig.AgentConfigId Select a).FirstOrDefault()
                If UpdateAgentConfigRecord Is Nothing Then

                    'If databse connection is not found in the update, is it a database update?
                    If (ExistingServiceConnectionConfig.BindingType <> MFTEnums.BindingTypes.TCPClient) Then
                        'Defer the deletion of the connection until after we add any new connections
                        ExistingServicesConnectionConfigsIdsToBeDeleted.Add(ExistingServiceConnectionConfig.AgentConfigId)
                        Continue For
                    Else
                        'Keep client connections
                    End If

                Else
                    'Translate AgentConfig from update DB to current server DBConfig
                    With ExistingServiceConnectionConfig.AgentConfigsRow
                        If cSPI.cSPILog.LogIsActive Then
                            cSPI.cSPILog.InsertMsg(String.Format("Updating AgentConfig for '{0}', BindingType={1}, Port={2}, EncryptionType={3}",
                            ServerNameUpper, CType(UpdateAgentConfigRecord.BindingType, MFTEnums.BindingTypes), UpdateAgentConfigRecord.PortNumber, CType(UpdateAgentConfigRecord.EncryptionType, MFTEnums.EncryptionTypes)
                            ), True)
                        End If

                        .AccessName = UpdateAgentConfigRecord.AccessName
                        ' Same value that was matched on above, so the row keeps its identity.
                        .AgentConfigId = UpdateAgentConfigRecord.AgentConfigId
                        .AlterDate = UpdateAgentConfigRecord.AlterDate
                        .AlterUser = UpdateAgentConfigRecord.AlterUser
                        .BindingType = UpdateAgentConfigRecord.BindingType
                        .EncryptionType = UpdateAgentConfigRecord.EncryptionType
                        .Flags = UpdateAgentConfigRecord.Flags
                        .LimitBytesPerMS = UpdateAgentConfigRecord.LimitBytesPerMS
                        .LimitPercentOfNet = UpdateAgentConfigRecord.LimitPercentOfNet
                        .PortNumber = UpdateAgentConfigRecord.PortNumber
                        .ProductId = UpdateAgentConfigRecord.ProductId
                        .TimeoutSeconds = UpdateAgentConfigRecord.TimeoutSeconds
                    End With

                End If
            Next
            'Accept changes so rows marked for delete return a status of DataRowState.Detached
            s_DBConfig.AcceptChanges()

            'Delete connections which no longer exist in SQL Server
            If ExistingServicesConnectionConfigsIdsToBeDeleted.Count > 0 Then
                ' Runs after the update loop has committed its edits with AcceptChanges, so the
                ' deletions are applied to committed rows.
                For Each ExistingServicesConnectionConfigIdToBeDeleted In ExistingServicesConnectionConfigsIdsToBeDeleted
                    ExistingService.DeleteConnectionInternal(ExistingServicesConnectionConfigIdToBeDeleted, False)
                Next
                'Accept changes so rows marked for delete return a status of DataRowState.Detached
                s_DBConfig.AcceptChanges()
            End If

            'Add new connections 
            For Each AgentConfigToAdd In ConfigsToAdd
                ' Checked against the snapshot taken before deletions. Only AgentConfigIds that
                ' were not already on the service get a new row. Select True with FirstOrDefault
                ' gives False when nothing matches.
                If Not (From a In ExistingServiceConnectionConfigs Where a.AgentConfigsRow.AgentConfigId = AgentConfigToAdd.AgentConfigId Select True).FirstOrDefault Then
                    If cSPI.cSPILog.LogIsActive Then
                        cSPI.cSPILog.InsertMsg(String.Format("Adding AgentConfig for '{0}', BindingType={1}, Port={2}, EncryptionType={3}",
                        ServerNameUpper, CType(AgentConfigToAdd.BindingType, MFTEnums.BindingTypes), AgentConfigToAdd.PortNumber, CType(AgentConfigToAdd.EncryptionType, MFTEnums.EncryptionTypes)
                        ), True)
                    End If

                    ' The new row copies every column from the update. ServiceConfigId is then
                    ' replaced, because the update database's id does not exist in s_DBConfig.
                    Dim NewAgentConfig = s_DBConfig.AgentConfigs.NewAgentConfigsRow
                    CopyDataRow(DBUpdates.AgentConfigs, AgentConfigToAdd, NewAgentConfig)
                    NewAgentConfig.ServiceConfigId = ExistingService.ServiceConfigsRow.ServiceConfigId
                    Dim AddedConnection As New ConnectionConfig(ExistingService, NewAgentConfig, Nothing)
                    Try
                        s_DBConfig.AgentConfigs.AddAgentConfigsRow(NewAgentConfig)
                        ' A service with ListenPorts takes every new connection as a listen port.
                        ' Otherwise new connections go to DestinationConfigs.
                        If ExistingService.ListenPorts IsNot Nothing Then
                            ExistingService.ListenPorts.Add(AddedConnection)
                        Else
                            ExistingService.DestinationConfigs.Add(AddedConnection)
                        End If
                    Catch ex2 As InvalidConstraintException
                        SPI_AssertErrAttach(ex2)
                        If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg("Failed add:" & AddedConnection.ToString)
                    End Try
                End If
            Next
            ' Cleared because the connection lists have just changed through deletes and adds.
            ExistingService._CurrentConnectionConfig = Nothing
            'NOTE: We aren't merging AgentConfig from SCAddRoute table.  Instead, we are adding missing Routs from the routed service with .NET Locks.

            'Correct the primary exchange connection
            ExistingServiceConnectionConfigs = New List(Of ConnectionConfig)(ExistingService.DestinationConfigs)
            If ExistingService.ListenPorts IsNot Nothing Then
                ExistingServiceConnectionConfigs.AddRange(ExistingService.ListenPorts)
            End If
            ' Connections flagged EnableUseForConfiguration win, with destinations searched before
            ' listen ports. Otherwise the first unencrypted destination is used, then the first
            ' destination. With no flagged connection and no destinations, DestExchangeConfig
            ' stays Nothing.
            ExistingService.DestExchangeConfig = (From a In ExistingServiceConnectionConfigs Where a.EnableUseForConfiguration Select a).FirstOrDefault
            If ExistingService.DestExchangeConfig Is Nothing AndAlso ExistingService.DestinationConfigs.Count > 0 Then
                ExistingService.DestExchangeConfig = (From c In ExistingService.DestinationConfigs Where c.EncryptionType = MFTEnums.EncryptionTypes.None Select c).FirstOrDefault
                'Default to a clear connectionif one exists, otherwise use the first connection which is required to be there.
                If ExistingService.DestExchangeConfig Is Nothing Then ExistingService.DestExchangeConfig = ExistingService.DestinationConfigs.Item(0)
            End If
        Catch ex As Exception
            SPI_AssertErrAttach(ex)
            ' Rethrown after attaching the error, so callers never see a False result from a
            ' failure. A normal return is always True.
            Throw
        Finally
            cSPI.SPIExit(_LogId)
        End Try
        Return _ret

    End Function

    Private Sub MergeOutboundConnections(ByVal DBUpdates As DBAgentConfig,
                       ByVal LocalService As ServiceConfig,
                       ByVal UpdateDBLocalServiceConfigId As Guid,
                       ByVal ExistingServicesWithConfigUpdates As List(Of ServiceConfig),
                       ByVal TranslateUpdateDBServiceConfigIds As Dictionary(Of Guid, Guid),
                       ByVal ConnectionsToAdd As List(Of DBAgentConfig.AgentConnectionsRow)
                       )
        Dim _LogId As Integer
        Try
            _LogId = cSPI.SPIEnter("SPIComConfig." & System.Reflection.MethodBase.GetCurrentMethod().Name)
            ' The same filtered list is matched against the destinations of every service in
            ' ExistingServicesWithConfigUpdates. Rows are not narrowed per service.
            Dim ConnectionsToUpdate = (From c In DBUpdates.AgentConnections
                                       Where c.DestServiceConfigId = UpdateDBLocalServiceConfigId _
                                       AndAlso c.SourceServiceConfigId = LocalService.ServiceConfigsRow.ServiceConfigId
                                       Select c).ToList
            'Update current list of outbounds for service
            For Each ExistingService In ExistingServicesWithConfigUpdates
                'Tag all connections to update with True or False if they should be deleted.
                For Each ClientConnection In ExistingService.DestinationConfigs
                    'Is this outbound connection found in the update?
                    Dim AgentConnectionsRow =
                        (From c In ConnectionsToUpdate
                            Where c.DestEncryptionType = ClientConnection.EncryptionType _
                            AndAlso c.DestBindingType = ClientConnection.BindingType _
                            AndAlso c.DestPortNumber = ClientConnection.Port
                            Select c).FirstOrDefault()

                    ' The local connection has no AgentConnection row yet, so it is added only
                    ' when the update matches on encryption, binding and port. Either way the
                    ' connection needs no further handling in this pass.
                    If ClientConnection.AgentConnection Is Nothing Then

                        If AgentConnectionsRow IsNot Nothing Then
                            'Yes, Log the add
                            If cSPI.cSPILog.LogIsActive Then
                                cSPI.cSPILog.InsertMsg(String.Format(
                                                       "Adding AgentConnection to '{0}', BindingType={1}, Port={2}, EncryptionType={3}, ConnectionId={4}",
                                                       ExistingService.ComputerNameUpper, ClientConnection.BindingType, ClientConnection.Port, ClientConnection.EncryptionType, AgentConnectionsRow.ConnectionId), True)
                            End If
                            Dim newAgentConnectionsRow = s_DBConfig.AgentConnections.NewAgentConnectionsRow
                            CopyDataRow(DBUpdates.AgentConnections, AgentConnectionsRow, newAgentConnectionsRow)  'Translate the id's to the current DBConfig so we can add or update them.
                            Dim NewId As Guid
                            ' Ids missing from the map keep their update database value. A source,
                            ' destination or route service that was not merged is not rewritten.
                            If TranslateUpdateDBServiceConfigIds.TryGetValue(newAgentConnectionsRow.SourceServiceConfigId, NewId) Then newAgentConnectionsRow.SourceServiceConfigId = NewId
                            If TranslateUpdateDBServiceConfigIds.TryGetValue(newAgentConnectionsRow.DestServiceConfigId, NewId) Then newAgentConnectionsRow.DestServiceConfigId = NewId
                            If TranslateUpdateDBServiceConfigIds.TryGetValue(newAgentConnectionsRow.RouteServiceConfigId, NewId) Then newAgentConnectionsRow.RouteServiceConfigId = NewId
                            Try
                                s_DBConfig.AgentConnections.AddAgentConnectionsRow(newAgentConnectionsRow)
                                ClientConnection.AgentConnection = newAgentConnectionsRow
                            Catch ex2 As InvalidConstraintException
                                SPI_AssertErrAttach(ex2)
                                If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg("Failed add:" & newAgentConnectionsRow.ToString)
                                ' Skips to the next destination without linking the failed row.
                                Continue For
                            End Try
                        End If

                        Continue For
                    End If

                    'If Connection not in new DB, maybe it was user deleted
                    If AgentConnectionsRow Is Nothing Then
                        ' A connection marked UserDeleted that is absent from the update keeps its
                        ' local row unchanged. Any nonzero result of the And counts as True.
                        If ClientConnection.AgentConnection.Flags And MFTEnums.Server_AgentConnectionsFlags.UserDeleted Then
                            Continue For
                        End If
                    End If
                    ' Covers two cases: the connection is absent from the update and not
                    ' user-deleted, or the ConnectionIds differ because the connection was
                    ' recreated. In both cases the local row is removed, and it is re-added below
                    ' only when the update has a matching row.
                    If AgentConnectionsRow Is Nothing OrElse Not (ClientConnection.AgentConnection.ConnectionId = AgentConnectionsRow.ConnectionId) Then
                        'In this case the user deleted and then recreated the same connection and our existing connection is pointing incorrectly to old data.
                        'Must propogate the delete so it can then be re-added (or updated)
                        'This row with mismatched ConnectionIds must be deleted as well since DBConfig (ClientConnection.AgentConnection) can't be updated with AgentConnection

                        'Yes, Log the delete
                        If cSPI.cSPILog.LogIsActive Then
                            cSPI.cSPILog.InsertMsg(String.Format(
                                                       "Removing old AgentConnection to '{0}', BindingType={1}, Port={2}, EncryptionType={3}, ConnectionId={4}",
                                                       ExistingService.ComputerNameUpper, ClientConnection.BindingType, ClientConnection.Port, ClientConnection.EncryptionType, ClientConnection.AgentConnection.ConnectionId), True)
                        End If
                        ' Removes the row from the table. The reference is then cleared so the add
                        ' branch below can attach a fresh row.
                        s_DBConfig.AgentConnections.RemoveAgentConnectionsRow(ClientConnection.AgentConnection)
                        ClientConnection.AgentConnection = Nothing
                    End If
                    ' Nothing left to update when the update has no matching row.
                    If AgentConnectionsRow Is Nothing Then
                        Continue For
                    End If

                    If ClientConnection.AgentConnection Is Nothing Then
                        'Yes, Log the add
                        If cSPI.cSPILog.LogIsActive Then
                            cSPI.cSPILog.InsertMsg(String.Format(
                                                   "Adding AgentConnection to '{0}', BindingType={1}, Port={2}, EncryptionType={3}, ConnectionId={4}",
                                                   ExistingService.ComputerNameUpper, ClientConnection.BindingType, ClientConnection.Port, ClientConnection.EncryptionType, AgentConnectionsRow.ConnectionId), True)
                        End If
                        Dim newAgentConnectionsRow = s_DBConfig.AgentConnections.NewAgentConnectionsRow
                        CopyDataRow(DBUpdates.AgentConnections, AgentConnectionsRow, newAgentConnectionsRow)  'Translate the id's to the current DBConfig so we can add or update them.
                        Dim NewId As Guid
                        If TranslateUpdateDBServiceConfigIds.TryGetValue(newAgentConnectionsRow.SourceServiceConfigId, NewId) Then newAgentConnectionsRow.SourceServiceConfigId = NewId
                        If TranslateUpdateDBServiceConfigIds.TryGetValue(newAgentConnectionsRow.DestServiceConfigId, NewId) Then newAgentConnectionsRow.DestServiceConfigId = NewId
                        If TranslateUpdateDBServiceConfigIds.TryGetValue(newAgentConnectionsRow.RouteServiceConfigId, NewId) Then newAgentConnectionsRow.RouteServiceConfigId = NewId
                        Try
                            s_DBConfig.AgentConnections.AddAgentConnectionsRow(newAgentConnectionsRow)
                            ClientConnection.AgentConnection = newAgentConnectionsRow
                        Catch ex2 As InvalidConstraintException
                            SPI_AssertErrAttach(ex2)
                            If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg("Failed add:" & newAgentConnectionsRow.ToString)
                            Continue For
                        End Try
                        ' The new row already holds the update's values, so the in-place update
                        ' below is skipped.
                        Continue For
                    End If

                    'Yes, Update it
                    'Select AgentConnections Uneditable Columns to log and verify matches.
                    With ClientConnection.AgentConnection
                        ' ConnectionId, service ids, binding, port and encryption are not copied.
                        ' The row was matched on those values, and a ConnectionId mismatch is
                        ' handled by delete and re-add.
                        .AccessName = AgentConnectionsRow.AccessName
                        .AlterDate = AgentConnectionsRow.AlterDate
                        .BestBytesPerMS = AgentConnectionsRow.BestBytesPerMS
                        .Compression = AgentConnectionsRow.Compression
                        .Flags = AgentConnectionsRow.Flags
                        .Latency = AgentConnectionsRow.Latency
                        .LimitBytesPerMS = AgentConnectionsRow.LimitBytesPerMS
                        .LimitPercentOfNet = AgentConnectionsRow.LimitPercentOfNet
                        .PerformanceTestDate = AgentConnectionsRow.PerformanceTestDate
                        .Priority = AgentConnectionsRow.Priority
                        .RouteAgentConfigId = AgentConnectionsRow.RouteAgentConfigId
                        .SendIPAddress = AgentConnectionsRow.SendIPAddress
                        .TimeoutSeconds = AgentConnectionsRow.TimeoutSeconds
                    End With
                    VerifyRowChanged(cSPI, s_DBConfig.AgentConnections, ClientConnection.AgentConnection)
                Next
            Next

            'Add ConnectionsToAdd
            For Each ClientConnection In ConnectionsToAdd
                If cSPI.cSPILog.LogIsActive Then
                    cSPI.cSPILog.InsertMsg(String.Format(
                                           "Adding AgentConnectionId={0}",
                                           ClientConnection.ConnectionId), True)
                End If
                Dim NewAgentConnectionsRow = s_DBConfig.AgentConnections.NewAgentConnectionsRow
                CopyDataRow(DBUpdates.AgentConnections, ClientConnection, NewAgentConnectionsRow)
                ' Only the source id is translated here, and only when it equals the update
                ' database's id for the local service. Destination and route ids are kept as they
                ' appear in the update.
                If NewAgentConnectionsRow.SourceServiceConfigId = UpdateDBLocalServiceConfigId Then NewAgentConnectionsRow.SourceServiceConfigId = LocalService.ServiceConfigsRow.ServiceConfigId
                Try
                    s_DBConfig.AgentConnections.AddAgentConnectionsRow(NewAgentConnectionsRow)
                Catch ex2 As InvalidConstraintException
                    SPI_AssertErrAttach(ex2)
                    If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg("Failed add:" & NewAgentConnectionsRow.ToString)
                End Try
            Next
        Catch ex As Exception
            SPI_AssertErrAttach(ex)
            Throw
        Finally
            cSPI.SPIExit(_LogId)
        End Try

    End Sub

#End Region
End Class
