Option Explicit On

Imports System.Collections.Generic
Imports System.Linq
Imports SPIStdBaseWLib
Imports SPIStdBaseLib
Imports SPIStdEnumLib
Imports SPIStdEnumLib.MFTEnums
Imports SPIDBLib

Partial Public Class SPIComConfig
    Implements IDisposable

    ''' <summary>
    ''' Merges one database's updates into s_DBConfig. Returns True when anything agents depend on
    ''' was added or changed. Exceptions are attached and rethrown, so a caller never gets a partial
    ''' False.
    ''' </summary>
    Private Function MergeInUpdates(ByVal DBUpdates As DBAgentConfig,
                                    ByVal UpdateDBGuid As Guid) As Boolean
        Dim EnterExitStackDepth As Integer
        Dim AgentsUpdated As Boolean = False
        Try
            'Adds or updates Sources listed for one instance.
            'Adds or updates ServiceConfigs and associated AgentConfigs, OutboundConnections and ParticipatingComputers with all "Current" flags turned off 
            'to be replaced completely with this list.  Before deleting, List of SuperJobs, Jobs, JobSteps and Job Stream Instructions  flags are added in to be merged in later.

            'Must be DBGuid and ComputerName in "A: DBGuid and ComputerName." 
            'Anything else passed in ignored by checking s_DBConfig instance with DBUpdates.  Doesn't matter what. Just can't keep it. 
            'Copy everything in SourceDatabases and ServiceConfigs that match exactly from DBUpdates into s_DBConfig (or (internally) replace rows there)
            'If OK then proceed to:
            'B: Computer Current status
            '1: ServiceConfig: insert or update record. 
            '2: Company: insert or update record
            '3: RemoteComputers: insert or update record
            '4: OutboundConnection: delete and insert record
            '5: ParticipatingComputer: delete and insert record
            '6: AgentConfigs: insert for new, but not delete or update. Holds  C: List of Current Flags
            '(These are the only things returned from Audit)

            'In B, each ServiceConfig that we keep (current) we save a cross index of the old ServiceConfigId to new (or currently existing) ServiceConfigId

            'B: Computer Current status
            'Each Agent and the Server has one ServiceConfig record with Flags value bit1= ServiceConfigs_Flags.Current
            '= True. This specifies that (except for scanning and special modes of the Server
            'agent) it is using that specific ServiceConfig record, and that the information
            'contained in that record is presumed to be True and supersedes information in
            'all other configs.  Each of the tables ServiceConfigs, ParticipatingComputers,
            'ReplicaAgentConnections, JobsAgentConnections, other xxxxAgentConnections tables,
            'and AgentConfigs has one record that matches each current ServiceConfig record
            'and whose Flags value also indicates that record to be current.

            '3: RemoteComputers: insert or update record
            '4: OutboundConnection: delete and insert record
            '5: ParticipatingComputer: delete and insert record
            '6: AgentConfigs: insert for new, but not delete or update. Holds  C: List of Current Flags
            '(These are the only things returned from Audit)

            'Delete obsolete current ServiceConfigId and related agent and connections. Adding new Current ServiceConfigId and agent Configs
            'Relationship changes:
            'SourceDatabases: Several handled together
            'SourceConnections: Handled with Agent Config changes -- do delete/add
            'AgentConfig: SourceDatabases, SourceConnections and ServiceConfigs
            'ParticipatingComputer:  SourceConnections
            'OutboundConnection: 2 ServiceConfigs and AgentConfigs. Delete related then add new with new ServiceConfigs
            'HistoryConnections:  SourceConnections
            'ScheduledJob: DBGuid is part of primary key, so wouldn't have been corrupted in DB, just when displayed
            'JobConnections: SourceConnection and AgentConfig
            'JobStep: Must exist to have JobConnection (in fact JobStream at this version)
            'SuperJob: Must DBGuid
            'JobStreamInstruction: JobSourceConnection and JobStep and DBGuid
            'Delete JobStreamInstruction, JobSteps and SuperJobs after deleting rest of DB. Add DBGuid and Job Schedule flags to keep, then add rest.
            'Clear Job Schedule flags to delete.  Delete before rest of DB.  If was being scanned, change it to User Alert and send AlertMessage.

            EnterExitStackDepth = cSPI.SPIEnter("SPIComConfig." & System.Reflection.MethodBase.GetCurrentMethod.Name, SPIBase.EnterExitTraceLevels.Debug)
            If cSPI.cSPILog.LogIsActive Then
                ' Bit 128 of DetailLevel, DebugMode or m_TraceConfigChanges each turn on the dump.
                ' Dumping every row is costly, so it is kept behind these checks.
                If cSPI.DebugMode OrElse m_TraceConfigChanges OrElse (cSPI.cSPILog.DetailLevel And SPIBase.EventLogDetailLevels.ConfigSetting) <> 0 Then
                    cSPI.cSPILog.InsertMsg("Original s_DBConfig: " & Environment.NewLine & SPIAdoNet.DisplayDatasetRows(s_DBConfig, True), True, True)
                End If
            End If

            'Process each instance

            Dim SrcDB As DBAgentConfig.SourceDatabasesRow

            'A: DBGuid and ComputerName.
            '---------------------------

            'Insert or update DBGuid record in SourceDatabases 
            '(this table not deleted after complete config so only insert or update needed)
            SrcDB = (From d In DBUpdates.SourceDatabases
                     Where d.DBGUID = UpdateDBGuid).FirstOrDefault
            ' Both branches below read SrcDB, so DBUpdates must carry a SourceDatabases row for
            ' UpdateDBGuid.
            Dim SrcDBRow = (From d In s_DBConfig.SourceDatabases
                            Where d.DBGUID = UpdateDBGuid).FirstOrDefault
            If SrcDBRow Is Nothing Then
                'Following happens for TestingMode only

                If cSPI.cSPILog.LogIsActive Then _
                    cSPI.cSPILog.InsertMsg(String.Format("Adding database record DBGuid={0}, Description={1}", SrcDB.DBGUID, SrcDB.Description), True, True)

                ' A new record takes the whole incoming row, key included, so it keeps the same
                ' DBGUID as the update.
                SrcDBRow = s_DBConfig.SourceDatabases.NewSourceDatabasesRow
                SPIAdoNet.CopyDataRow(DBUpdates.SourceDatabases, SrcDB, SrcDBRow)
                s_DBConfig.SourceDatabases.AddSourceDatabasesRow(SrcDBRow)
                AgentsUpdated = True
            Else
                ' The existing row keeps its DBGUID and any columns not listed here. A new column
                ' added to SourceDatabases must be added to this list to be merged.
                With SrcDBRow
                    'Only copy known non-key fields
                    .AlterDate = SrcDB.AlterDate
                    .DBDateZero = SrcDB.DBDateZero
                    .Description = SrcDB.Description
                    .Flags = SrcDB.Flags
                    .PublicKey = SrcDB.PublicKey
                    .Reg1 = SrcDB.Reg1
                    .Reg2 = SrcDB.Reg2
                    .SchemaVersion = SrcDB.SchemaVersion
                End With
                With SrcDBRow
                    ' RowState is read after VerifyRowChanged, so its outcome decides whether this
                    ' update alone notifies agents.
                    SPIAdoNet.VerifyRowChanged(cSPI, s_DBConfig.SourceDatabases, SrcDBRow)
                    If .RowState <> DataRowState.Unchanged Then
                        If cSPI.cSPILog.LogIsActive Then _
                            cSPI.cSPILog.InsertMsg(String.Format("Updated database record DBGuid={0}, Description={1}", SrcDB.DBGUID, SrcDB.Description), True, True)
                        '_SourceDB Instance information could have been updated -- agents need to be notified
                        AgentsUpdated = True
                    End If
                End With
            End If

            'B: Computer Current status
            '--------------------------

            'If there is no current instance on file for this computer change the current instance to this computer
            'FYI ProperDnsName is only avaliable after some sort of Startup.  Use computer name for now.

            'Step through the ServiceConfigs one by one and either update or delete it before handling new ones:
            ' If Localcomputer gets new ServiceConfig the save new ID to change these AgentConnections as well.
            'New OutboundConnections need new from, to and agent info as both (to and from) will change on any config change.
            Dim LocalServiceConfig = FindOrCreateServiceConfig2(MachineName.LocalMachine.ComputerNameUpper, False, "", _
                                                                 AgentConfig_Flags.TopologyIsCurrent, _
                                                                 BindingTypes.NetTcpBinding, _
                                                                 EncryptionTypes.None, _
                                                                 0, _
                                                                 Server_ServiceConfigsFlags.None)

            ' Maps an incoming ServiceConfigId to the local ServiceConfigId that replaces it, so
            ' rows that still refer to the incoming id can be redirected. Add throws if the same
            ' incoming id is mapped twice.
            Dim OldToNewServiceConfigId As New Dictionary(Of Guid, Guid)

            ' FirstOrDefault gives the default Guid when the update has no ServiceConfig for the
            ' local computer. The match is on the upper-invariant name, as for s_ServiceConfigs.
            Dim OldLocalServiceConfigId As Guid = (From s In DBUpdates.ServiceConfigs
                                                   Where s.ComputerName.ToUpperInvariant = MachineName.LocalMachine.ComputerNameUpper
                                                   Select s.ServiceConfigId).FirstOrDefault

            'End of B

            '2: Each ServiceConfig 
            '---------------------

            'For each new ServiceConfig:
            'If new.alterdate > existing.alterdate (if old ServiceConfig exists)
            '   Add new ServiceConfig added with new GUID
            'Else if new.alterdate = existing.alterdate 
            '   'Since this should only happen in development Test mode where it is very difficult to force, keep server value
            '   If there is an current ServiceConfig with same ComputerName or there isn't but new is current
            '      Replace that ServiceConfig with old one in new list
            '   Else
            '      Leave current DB value in place
            'Else
            '   If there is an current ServiceConfig with same ComputerName or there isn't but new is current
            '      'Keep original Server ServiceConfig
            '   Else
            '      'Ignoring temporary oddity where remote adds his own topology, and won't see that 1 new ServiceConfig and 1 old ServiceConfig are all that are current.
            '      'This with the alterdate.  Leave as is.
            'End If

            'If there is an existing ServiceConfig for this computer name and the new one has a later AlterDate:
            '   Remove the existing One
            'if there is none:
            '   If There's a new ServiceConfig add it in (at the end so we don't lose that record later when adding).
            'For all ServiceConfigs (whether added or not)
            '  Save cross reference of old ServiceConfig (which will be found by saved GUID) to the replacement here, so that non Current entries can be found later
            '   Added at end after deletes so that already existing ServiceConfigId for existing AgentConfig are kept
            '      AgentConfig is deleted and added
            'Finished with loop ServiceConfig

            Dim NewServiceConfigs As New HashSet(Of Guid)
            ' Filled by MergeExistingServiceConfig. Outbound connections are merged when it holds
            ' at least one entry or a new ServiceConfig brought some.
            Dim FindNewComputers As New List(Of ServiceConfig)
            ' Outbound connections for newly added ServiceConfigs are collected here. They are not
            ' inserted inside the loop, because their endpoints may belong to ServiceConfigs
            ' merged later in it.
            Dim NewOutboundConnections As New List(Of DBAgentConfig.AgentConnectionsRow)
            For Each Service As DBAgentConfig.ServiceConfigsRow In DBUpdates.ServiceConfigs
                ' Rows for any other database are dropped, so one call can never change another
                ' database's computers.
                If Service.DBGUID <> UpdateDBGuid Then
                    If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg(String.Format("Ignoring ServiceConfig for {0}, ServiceConfigId={1}, for unexpected DBGUID={2}", Service.ComputerName, Service.ServiceConfigId, Service.DBGUID), True, True)
                Else
                    ' Upper-invariant so that "srv1" and "SRV1" hit the same s_ServiceConfigs
                    ' entry.
                    Dim ComputerNameUpper As String = Service.ComputerName.ToUpperInvariant
                    Dim ExistingServiceConfig As ServiceConfig = Nothing
                    If s_ServiceConfigs.TryGetValue(ComputerNameUpper, ExistingServiceConfig) Then

                        'For each new ServiceConfig where there's already an ServiceConfig with the same computername: 
                        'If new.alterdate > existing.alterdate 
                        '   Remove the existing One
                        '   Add new ServiceConfig added with new GUID
                        'Else if new.alterdate = existing.alterdate 
                        '   'Since this should only happen in development Test mode where it is very difficult to force, keep server value
                        '   If there is an current ServiceConfig with same ComputerName or there isn't but new is current
                        '      Replace that ServiceConfig with old one in new list
                        '   Else
                        '      Leave current DB value in place
                        'Else
                        '  If there is an current ServiceConfig with same ComputerName or there isn't but new is current
                        '      'Keep original Server ServiceConfig
                        '   Else
                        '      'Ignoring temporary oddity where remote adds his own topology, and won't see that 1 new ServiceConfig and 1 old ServiceConfig are all that are current.
                        '      'This with the alterdate.  Leave as is.
                        'End If


                        'Is incoming AlterDate later than the one on file for this ComputerName?
                        Dim CurrentIsOutdated As Boolean
                        'If so, don't check whether new one is current, otherwise 
                        CurrentIsOutdated = Service.AlterDate > ExistingServiceConfig.ServiceConfigsRow.AlterDate

                        ' The tests below run in order, and each runs only while no earlier test
                        ' has found the local entry outdated.
                        If Not CurrentIsOutdated Then
                            'Are all current Agent or Local Server Settings being deleted due to overlapping computer names within agent config sets that are all being removed?
                            'Have to be careful in testing/version update mode (where multiple Server versions are being run sequentially) where there may be no
                            '(current) Server setting at all until one is added, as well.

                            Dim UpdateServerAlterDate = (From c In DBUpdates.AgentConfigs
                                                         Where c.ServiceConfigId = Service.ServiceConfigId
                                                         Order By c.AlterDate Descending).Select(Function(c) c.AlterDate).FirstOrDefault
                            ' FirstOrDefault yields the type's default when no AgentConfig
                            ' matches. A side with no dated AgentConfig therefore counts as at or
                            ' before DBDateZero.
                            Dim UpdateAgentAlterDate = (From c In s_DBConfig.AgentConfigs
                                                        Where c.ServiceConfigId = ExistingServiceConfig.ServiceConfigsRow.ServiceConfigId
                                                        Order By c.AlterDate Descending).Select(Function(c) c.AlterDate).FirstOrDefault

                            ' Outdated when the incoming latest AgentConfig date is later than the
                            ' local one. It is also outdated when the incoming side is at or
                            ' before DBDateZero while the local side is after it. Example:
                            ' incoming 10:05 vs local 10:00 gives True; equal dates give False.
                            CurrentIsOutdated = (
                                                UpdateServerAlterDate <= SPIBase.DBDateZero AndAlso
                                                UpdateAgentAlterDate > SPIBase.DBDateZero
                                                ) OrElse UpdateServerAlterDate > UpdateAgentAlterDate
                        End If

                        If Not CurrentIsOutdated Then
                            'Are any Current links remaining for the new Agent Config being merged in?

                            Dim UpdateServerAlterDate = (From ac In DBUpdates.AgentConnections
                                                         Join c In DBUpdates.AgentConfigs On ac.SourceServiceConfigId Equals c.ServiceConfigId
                                                         Where Service.ServiceConfigId = c.ServiceConfigId
                                                         Order By ac.AlterDate Descending
                                                         Select ac.AlterDate).FirstOrDefault

                            Dim UpdateAgentAlterDate = (From ac In s_DBConfig.AgentConnections
                                                        Join c In s_DBConfig.AgentConfigs On ac.SourceServiceConfigId Equals c.ServiceConfigId
                                                        Where ExistingServiceConfig.ServiceConfigsRow.ServiceConfigId = c.ServiceConfigId
                                                        Order By ac.AlterDate Descending
                                                        Select ac.AlterDate).FirstOrDefault

                            ' The same comparison as for AgentConfigs, applied to the latest
                            ' AgentConnections date reached through each side's AgentConfigs.
                            CurrentIsOutdated = (
                                                UpdateServerAlterDate <= SPIBase.DBDateZero AndAlso
                                                UpdateAgentAlterDate > SPIBase.DBDateZero
                                                ) OrElse UpdateServerAlterDate > UpdateAgentAlterDate
                        End If
                        ' Select True with FirstOrDefault gives True if any incoming connection
                        ' starts from this ServiceConfigId, and False when there is none.
                        If Not CurrentIsOutdated Then
                            'Are any Current links remaining for the Current Agent Config?
                            CurrentIsOutdated = (From c In DBUpdates.AgentConnections
                                                 Where c.SourceServiceConfigId = Service.ServiceConfigId
                                                 Select True).FirstOrDefault
                        End If
                        ' Applies only when the name is the local machine's and the entry carries
                        ' LocalServer. Another computer's entry can still be replaced even if one
                        ' of the tests marked it outdated.
                        If CurrentIsOutdated AndAlso ExistingServiceConfig.ComputerNameUpper = MachineName.LocalMachine.ComputerNameUpper AndAlso (ExistingServiceConfig.Flags And ServiceConfig_Flags.LocalServer) <> 0 Then
                            'Merge current Local Server setting can never be outdated - the one we have is always the one we want.
                            CurrentIsOutdated = False
                        End If


                        ' When the local entry is kept, the incoming ServiceConfigId is redirected
                        ' to it, and nothing in s_DBConfig is changed for this computer.
                        If Not CurrentIsOutdated Then
                            'We are keeping current ServiceConfigId. All merges are to first (earliest) one found.

                            If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg(String.Format("Ignoring current ServiceConfig update for '{0}' ", ComputerNameUpper), True, True)
                            'Replacing individual ServiceConfigIds with first (earliest) one if there were multiple
                            OldToNewServiceConfigId.Add(Service.ServiceConfigId, ExistingServiceConfig.ServiceConfigsRow.ServiceConfigId)
                        ElseIf MergeExistingServiceConfig(ExistingServiceConfig, OldToNewServiceConfigId, Service, ComputerNameUpper, DBUpdates, FindNewComputers) Then
                            ' Set only when MergeExistingServiceConfig reports a change, so an
                            ' outdated entry that merged nothing does not notify agents.
                            AgentsUpdated = True
                        End If

                    Else

                        ' s_ServiceConfigs had no entry, yet s_DBConfig may still hold a row under
                        ' this name. Only the first such row is removed.
                        Dim ServiceConfig = (From c In s_DBConfig.ServiceConfigs
                                             Where c.ComputerName.ToUpperInvariant = ComputerNameUpper
                                             Select c).FirstOrDefault
                        If ServiceConfig IsNot Nothing Then
                            If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg(String.Format("Removing old ServiceConfigId={0} for {1}", ServiceConfig.ServiceConfigId, ServiceConfig.ComputerName), True, True)
                            ServiceConfig.Delete()
                            ' AcceptChanges on the whole dataset commits every pending change made
                            ' so far, including the SourceDatabases update above. Afterwards those
                            ' rows read as Unchanged. The deleted row is dropped from its table
                            ' before the new row is added.
                            s_DBConfig.AcceptChanges()
                        End If

                        'ServiceConfig was not found, either is truly new or being renamed and AlterDate is later, or ServiceConfigId has changed.


                        If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg(String.Format("Adding ServiceConfig and AgentConfigs for '{0}'", ComputerNameUpper), True, True)

                        'No existing ServiceConfig for this computer.  Add it.
                        Dim Add = s_DBConfig.ServiceConfigs.NewServiceConfigsRow
                        ' CopyDataRow copies the incoming ServiceConfigId as well, so AgentConfigs
                        ' copied below still match it.
                        SPIAdoNet.CopyDataRow(DBUpdates.ServiceConfigs, Service, Add)
                        s_DBConfig.ServiceConfigs.AddServiceConfigsRow(Add)
                        NewServiceConfigs.Add(Add.ServiceConfigId)
                        AgentsUpdated = True

                        ' Incoming AgentConfigs are added unchanged and keep their
                        ' ServiceConfigId, pointing at the row just added.
                        Dim AddAgentConfigs = (From a In DBUpdates.AgentConfigs
                                               Where a.ServiceConfigId = Service.ServiceConfigId
                                               Select a).ToList
                        For Each Agent In AddAgentConfigs
                            Dim AddAgent = s_DBConfig.AgentConfigs.NewAgentConfigsRow
                            SPIAdoNet.CopyDataRow(DBUpdates.AgentConfigs, Agent, AddAgent)
                            If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg(String.Format("Adding AgentConfigs AgentConfigId={0} for '{1}'", AddAgent.AgentConfigId, ComputerNameUpper), True, True)
                            s_DBConfig.AgentConfigs.AddAgentConfigsRow(AddAgent)
                        Next
                        'Outbound connections must be added in after all Service and Agent Configs have been merged in.
                        Dim AddOutboundConnections = (From c In DBUpdates.AgentConnections
                                                      Where c.SourceComputer = Service.ComputerName
                                                      Select c).ToList
                        If AddOutboundConnections.Count > 0 Then
                            NewOutboundConnections.AddRange(AddOutboundConnections)
                        End If
                    End If
                End If
            Next

            'Now (after merging ServiceConfig deletes and adds) delete and re-add all the Outbound Connections for the new servers.
            If FindNewComputers.Count = 0 AndAlso NewOutboundConnections.Count = 0 Then Exit Try
            ' Reached when an existing ServiceConfig was merged or a new one brought outbound
            ' connections. Otherwise Exit Try skips this merge, the AgentsUpdated assignment
            ' below and the ServiceConfigs commit.
            MergeOutboundConnections(DBUpdates, LocalServiceConfig, OldLocalServiceConfigId, FindNewComputers, OldToNewServiceConfigId, NewOutboundConnections)
            AgentsUpdated = True

            ' Commits only ServiceConfigs. Pending changes in other tables keep their RowState.
            s_DBConfig.ServiceConfigs.AcceptChanges()
        Catch ex As Exception
            SPI_AssertErrAttach(ex, "", "")
            ' Rethrown after attaching, so callers see the failure and no result is returned.
            Throw
        Finally
            cSPI.SPIExit(EnterExitStackDepth)
        End Try
        ' Also returned after Exit Try, with whatever the loop and the SourceDatabases step had
        ' set.
        Return AgentsUpdated
    End Function


End Class
