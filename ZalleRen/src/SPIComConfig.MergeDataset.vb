' Merges an imported agent configuration dataset into the shared configuration dataset s_DBConfig
' while holding a write lock. It first makes sure a SourceDatabases row exists for NewDBGuid. It
' then updates or adds one service config row per imported computer and replaces that row's agent
' configs. Last, it rebuilds the agent connections, mapping each imported service config id to the
' local row of the same computer tagged with NewDBGuid. Changes are committed with AcceptChanges
' between phases, and cached rows on the s_ServiceConfigs objects are cleared at the end.
Option Explicit On
Option Strict On

Imports System.Security.Cryptography.X509Certificates
Imports System.ServiceModel
Imports SPIDBLib
Imports SPIDBLib.SPIAdoNet
Imports SPIDBLib.SPIEnumsDB
Imports SPIStdBaseLib
Imports SPIStdBaseLib.SPIBase
Imports SPIStdEnumLib
Imports SPIStdEnumLib.MFTEnums

Imports System.Data

Partial Public Class SPIComConfig : Implements IDisposable

    '**
    '* Used to handle the purposeful deadlocks during DB Merge.
    '***


    Friend Sub MergeDataset(ImportDB As DBAgentConfig, NewDBGuid As Guid, FromConfigImport As Boolean)
        ' Declared outside the Try so the Finally block can pass the frame to SPIExit even when
        ' SPIEnter's caller fails later.
        Dim CurStackFrame As Integer

        Try
            CurStackFrame = cSPI.SPIEnter("SPIComConfig.MergeDataset", SPIStdBaseLib.SPIBase.EnterExitTraceLevels.Entry)

            ' The write lock is held for the whole merge, so no reader sees s_DBConfig half
            ' merged, and the Using releases it even when an exception escapes.
            Using (SPIReaderWriterWait.CreateWriteLock(s_LockDBAndConfig))
                If cSPI.cSPILog.LogIsActive Then
                    cSPI.cSPILog.InsertMsg("Dataset being merged in: " & Environment.NewLine & SPIAdoNet.DisplayDatasetRows(ImportDB, True), True, True)
                End If

                ' A configuration must already be loaded; the merge adds to it and never creates
                ' it.
                If s_DBConfig Is Nothing Then
                    Throw New ApplicationException("The configuration database has not been loaded.")
                End If
                ValidateConfigDB(s_DBConfig)

                '**
                ' Create the SourceDatabase entry in the existing DB Config if it does not exists.
                '***
                Dim ExistingSourceDBRow = (From i In s_DBConfig.SourceDatabases
                                           Where i.DBGUID = NewDBGuid
                                           Select i).FirstOrDefault
                ' When the merged GUID is the remote database's own GUID, any existing row for it
                ' is deleted and committed, so the block below rebuilds it from the imported data.
                If NewDBGuid = RemoteDBGuid AndAlso ExistingSourceDBRow IsNot Nothing Then
                    'Remove self database row 
                    ExistingSourceDBRow.Delete()
                    s_DBConfig.AcceptChanges()
                    ExistingSourceDBRow = Nothing
                End If

                If ExistingSourceDBRow Is Nothing Then
                    'Because this is a DB merge, add new row representing the source database guid
                    Dim SourceDBRow = (From d In ImportDB.SourceDatabases Order By d.DBGUID Descending Select d).FirstOrDefault()
                    ' The new row is keyed by NewDBGuid rather than by the imported GUID, while
                    ' PublicKey, Reg1 and Reg2 start empty.
                    Dim NewSourceDBRow = s_DBConfig.SourceDatabases.NewSourceDatabasesRow()
                    With NewSourceDBRow
                        .AlterDate = SourceDBRow.AlterDate
                        .DBDateZero = DBDateZero
                        .DBGUID = NewDBGuid
                        .Description = SPI_Msg(6956)
                        .Flags = SourceDBRow.Flags
                        .PublicKey = ""
                        .Reg1 = ""
                        .Reg2 = ""
                        .SchemaVersion = SourceDBRow.SchemaVersion
                        s_DBConfig.SourceDatabases.AddSourceDatabasesRow(NewSourceDBRow)
                    End With
                End If

                '**
                ' Create the service configs with no LDAPID set and no SaveId set
                '***
                For Each sc As DBAgentConfig.ServiceConfigsRow In ImportDB.ServiceConfigs.Rows
                    ' A local row of the same computer matches when its DBGUID is null or equals
                    ' the imported row's DBGUID. The first one after ordering is updated in place
                    ' rather than duplicated.
                    Dim ExistingSvcConfigRow = (From s In s_DBConfig.ServiceConfigs
                                                Where s.ComputerName = sc.ComputerName AndAlso (s.IsDBGUIDNull OrElse
                                                      s.DBGUID = sc.DBGUID)
                                                Order By s.DBGUID
                                                Select s).FirstOrDefault()
                    ' With no match, a fresh row is built carrying the imported ServiceConfigId
                    ' and NewDBGuid. Its limits are zero and its strings empty, so every
                    ' conditional copy below takes the imported value.
                    If ExistingSvcConfigRow Is Nothing Then
                        ExistingSvcConfigRow = s_DBConfig.ServiceConfigs.NewServiceConfigsRow
                        With ExistingSvcConfigRow
                            .ComputerName = sc.ComputerName
                            .DBGUID = NewDBGuid
                            .DestLimitBytesPerMS = 0
                            .ServerId = 0
                            .ServiceConfigId = sc.ServiceConfigId
                            .MaxDiskBusy = 0
                            .MaxFileCopies = 0
                            .SendIPAddress = ""
                            .SID = "" 'ST does not know SID for this Agent
                            .SystemLimitBytesPerMS = 0
                            .SystemLimitPercentOfNet = 1
                            .TimeoutSeconds = 0
                            .TracePath = ""
                        End With
                    End If
                    ' AgentOptions, dates, certificate, flags, rate limits and version are always
                    ' overwritten. MaxDiskBusy, MaxFileCopies, TimeoutSeconds, SendIPAddress and
                    ' TracePath are only replaced when the local value is unset or the row belongs
                    ' to NewDBGuid. Example: a matched row with another GUID and MaxDiskBusy 5
                    ' keeps 5 against an imported 8, but takes 8 if it held 0.
                    With ExistingSvcConfigRow
                        .AgentOptions = sc.AgentOptions
                        .AlterDate = sc.AlterDate
                        .AlterUser = sc.AlterUser
                        .CertFindType = sc.CertFindType
                        .CertMatchValue = If(sc.CertMatchValue, "")
                        If .MaxDiskBusy = 0 OrElse .DBGUID = NewDBGuid Then .MaxDiskBusy = sc.MaxDiskBusy
                        If .MaxFileCopies = 0 OrElse .DBGUID = NewDBGuid Then .MaxFileCopies = sc.MaxFileCopies
                        If .TimeoutSeconds = 0 OrElse .DBGUID = NewDBGuid Then .TimeoutSeconds = sc.TimeoutSeconds
                        .Flags = sc.Flags
                        If Len(.SendIPAddress) = 0 OrElse .DBGUID = NewDBGuid Then .SendIPAddress = sc.SendIPAddress
                        ' SID is cleared on matched existing rows too, not only on new ones.
                        .SID = "" 'ST does not know SID for this Agent
                        .DestLimitBytesPerMS = sc.DestLimitBytesPerMS
                        .SystemLimitBytesPerMS = sc.SystemLimitBytesPerMS
                        .SystemLimitPercentOfNet = sc.SystemLimitPercentOfNet
                        .VersionMajor = sc.VersionMajor
                        .VersionMinor = sc.VersionMinor
                        If Len(.TracePath) = 0 OrElse .DBGUID = NewDBGuid Then .TracePath = If(sc.TracePath, "")
                    End With
                    ' Detached means the row was created above and is not yet in the table, so the
                    ' flag bits and the add apply only to new rows. Bit 512 is set for a non-empty
                    ' NewDBGuid, and a config import sets 512 and 4194304 together.
                    If ExistingSvcConfigRow.RowState = DataRowState.Detached Then
                        If NewDBGuid <> Guid.Empty Then
                            ExistingSvcConfigRow.Flags = ExistingSvcConfigRow.Flags Or 512
                        End If
                        If FromConfigImport Then
                            ExistingSvcConfigRow.Flags = ExistingSvcConfigRow.Flags Or 512 Or 4194304
                        End If
                        s_DBConfig.ServiceConfigs.AddServiceConfigsRow(ExistingSvcConfigRow)
                        If cSPI.cSPILog.LogIsActive Then
                            cSPI.cSPILog.InsertMsg($"Adding new ServiceConfigsRow for {ExistingSvcConfigRow.ComputerName}", True, True)
                        End If
                    End If

                    '**
                    ' Fill the Agent Config relative to this service config
                    '***
                    Dim agentConfigs = CType(ImportDB.AgentConfigs.Select($"ServiceConfigId='{sc.ServiceConfigId.ToString}'"), DBAgentConfig.AgentConfigsRow())
                    '**
                    ' The AgentConfigId index is the same for all rows in the agent record so it is safe to use the AgentConfigId to find the real index
                    ' and the corresponding row must be deleted.
                    '***
                    If agentConfigs.Count > 0 Then
                        ' Local agent configs are deleted only when the import has at least one
                        ' for this service config; otherwise the existing ones stay. The lookup
                        ' uses the imported ServiceConfigId, while deletion uses the local row's
                        ' id, which can differ when the match was made by computer name.
                        Dim ExistingAgentCs = (From a In s_DBConfig.AgentConfigs
                                               Where a.ServiceConfigId = ExistingSvcConfigRow.ServiceConfigId
                                               Select a).ToList
                        For Each ea In ExistingAgentCs
                            ea.Delete()
                        Next
                        ' Committing the deletes removes the rows from the table before their
                        ' replacements are added.
                        s_DBConfig.AcceptChanges()
                    End If
                    ' Each imported agent config keeps its AgentConfigId but is re-parented to the
                    ' local ServiceConfigId, and ProductId is reset to 0.
                    For Each xs In agentConfigs
                        Dim newAgentCfg = s_DBConfig.AgentConfigs.NewAgentConfigsRow
                        newAgentCfg.AgentConfigId = xs.AgentConfigId
                        newAgentCfg.AccessName = xs.AccessName
                        newAgentCfg.AlterDate = xs.AlterDate
                        newAgentCfg.AlterUser = xs.AlterUser
                        newAgentCfg.BindingType = xs.BindingType
                        newAgentCfg.EncryptionType = xs.EncryptionType
                        newAgentCfg.Flags = xs.Flags
                        newAgentCfg.LimitBytesPerMS = xs.LimitBytesPerMS
                        newAgentCfg.LimitPercentOfNet = xs.LimitPercentOfNet
                        newAgentCfg.PortNumber = xs.PortNumber
                        newAgentCfg.ProductId = 0
                        newAgentCfg.ServiceConfigId = ExistingSvcConfigRow.ServiceConfigId
                        newAgentCfg.TimeoutSeconds = xs.TimeoutSeconds
                        s_DBConfig.AgentConfigs.AddAgentConfigsRow(newAgentCfg)
                        If cSPI.cSPILog.LogIsActive Then
                            cSPI.cSPILog.InsertMsg($"New AgentConfigsRow ServiceConfigId={xs.ServiceConfigId}, AgentConfigId={xs.AgentConfigId}, BindingType={CType(xs.BindingType, BindingTypes)}, EncryptionType={CType(xs.EncryptionType, EncryptionTypes)}", True, True)
                        End If
                    Next
                Next

                ' Commits the service and agent config changes, so the connection phase below
                ' starts from a clean row state.
                s_DBConfig.AcceptChanges()
                '**
                ' Create the new agent connection records
                '***
                For Each t In ImportDB.ServiceConfigs.Rows
                    Dim tsc = CType(t, DBAgentConfig.ServiceConfigsRow)
                    ' Only connections whose source is this imported service config are rebuilt
                    ' here.
                    Dim ImportConnections = (From c In ImportDB.AgentConnections
                                             Where c.SourceServiceConfigId = tsc.ServiceConfigId
                                             Select c).ToList
                    ' The local source must be a row of the same computer tagged with NewDBGuid. A
                    ' row matched earlier through a null or different DBGUID is not found, and its
                    ' connections are skipped.
                    Dim TargetSrcSvcCfg = (From s In s_DBConfig.ServiceConfigs
                                           Where s.DBGUID = NewDBGuid AndAlso
                                                 s.ComputerName = tsc.ComputerName
                                           Order By s.DBGUID
                                           Select s).FirstOrDefault
                    If TargetSrcSvcCfg Is Nothing Then Continue For
                    For Each ac In ImportConnections
                        ' The destination is translated from imported id to computer name to local
                        ' row. If the id is absent from the import, the name is Nothing, no local
                        ' row matches, and the connection is skipped.
                        Dim ImportDestComputerName = (From s In ImportDB.ServiceConfigs
                                                      Where s.ServiceConfigId = ac.DestServiceConfigId
                                                      Select s.ComputerName).FirstOrDefault
                        Dim TargetDestSrcSvcCfg = (From s In s_DBConfig.ServiceConfigs
                                                   Where s.DBGUID = NewDBGuid AndAlso
                                                         s.ComputerName = ImportDestComputerName
                                                   Order By s.DBGUID
                                                   Select s).FirstOrDefault
                        If TargetDestSrcSvcCfg Is Nothing Then Continue For
                        Dim ImportRouteComputerName = (From s In ImportDB.ServiceConfigs
                                                       Where s.ServiceConfigId = ac.RouteServiceConfigId
                                                       Select s.ComputerName).FirstOrDefault
                        ' The route endpoint is resolved the same way, and a connection missing
                        ' any of its three endpoints is never added.
                        Dim TargetRouteSrcSvcCfg = (From s In s_DBConfig.ServiceConfigs
                                                    Where s.DBGUID = NewDBGuid AndAlso
                                                          s.ComputerName = ImportRouteComputerName
                                                    Order By s.DBGUID
                                                    Select s).FirstOrDefault
                        If TargetRouteSrcSvcCfg Is Nothing Then Continue For
                        ' ConnectionId and RouteAgentConfigId are copied as they are, while the
                        ' three service config ids are remapped. Example: imported source id 3 on
                        ' computer A, where A's local row for NewDBGuid has id 17, gives
                        ' SourceServiceConfigId 17.
                        Dim newAC = s_DBConfig.AgentConnections.NewAgentConnectionsRow()
                        newAC.AccessName = ac.AccessName
                        newAC.AlterDate = ac.AlterDate
                        newAC.BestBytesPerMS = ac.BestBytesPerMS
                        newAC.Compression = ac.Compression
                        newAC.ConnectionId = ac.ConnectionId
                        newAC.DestServiceConfigId = TargetDestSrcSvcCfg.ServiceConfigId
                        newAC.Flags = ac.Flags
                        newAC.Latency = ac.Latency
                        newAC.LimitBytesPerMS = ac.LimitBytesPerMS
                        newAC.LimitPercentOfNet = ac.LimitPercentOfNet
                        newAC.PerformanceTestDate = ac.PerformanceTestDate
                        newAC.Priority = ac.Priority
                        newAC.RouteAgentConfigId = ac.RouteAgentConfigId
                        newAC.RouteServiceConfigId = TargetRouteSrcSvcCfg.ServiceConfigId
                        newAC.SendIPAddress = ac.SendIPAddress
                        newAC.SourceServiceConfigId = TargetSrcSvcCfg.ServiceConfigId
                        newAC.TimeoutSeconds = ac.TimeoutSeconds
                        s_DBConfig.AgentConnections.AddAgentConnectionsRow(newAC)

                    Next
                Next

                ' Commits the new connections before the merged dataset is logged.
                s_DBConfig.AcceptChanges()

                If cSPI.cSPILog.LogIsActive Then
                    cSPI.cSPILog.InsertMsg("Merged dataset: " & Environment.NewLine & SPIAdoNet.DisplayDatasetRows(s_DBConfig, True), True, True)
                End If

                ' Each object in s_ServiceConfigs drops its cached row reference, since the merge
                ' may have rewritten or replaced those rows.
                For Each sc In s_ServiceConfigs.Values
                    sc._ServiceConfigsRow = Nothing
                Next
            End Using

        Catch ex As Exception
            ' Error details are attached, and Throw rethrows the same exception with its stack
            ' intact; the Finally block still closes the trace frame.
            SPI_AssertErrAttach(ex, "", "")
            Throw
        Finally
            cSPI.SPIExit(CurStackFrame)
        End Try
    End Sub

End Class
