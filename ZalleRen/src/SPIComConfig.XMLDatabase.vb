Imports System.IO
Imports System.Runtime.InteropServices
Imports SPIDBLib
Imports SPIStdBaseLib
Imports SPIStdBaseLib.SPIBase
Imports SPIStdEnumLib
Imports SPIStdEnumLib.MFTEnums
Imports SPIStdBaseWLib

Partial Public Class SPIComConfig
    Implements IDisposable
#Region "Import XML Configuration"
    ''' <summary>Replace the current definitions with those contained in an XML configuration file.</summary>
    ''' <remarks>We will leave any "Local Definitions" (primary database) in place, and will replace any items
    ''' associated with a database that matches the database in <paramref name="ImportDB"/>. If no DB matches,
    ''' then we will add the new database and its items to the configuration. This is intended to allow the
    ''' SPIDefine configuration utility to export a configuration and import into a remote machine/service.</remarks>
    Public Sub ReplaceDataset(ImportDB As DBAgentConfig)
        Dim nEnter As Integer
        Dim dr As List(Of DBAgentConfig.ServiceConfigsRow)
        Dim ar As List(Of DBAgentConfig.AgentConfigsRow)
        Dim aRows As List(Of DBAgentConfig.AgentConnectionsRow)
        Dim cs As List(Of ServiceConfig)
        Dim oldsdb As List(Of DBAgentConfig.SourceDatabasesRow)

        Try
            nEnter = cSPI.SPIEnter(NameOf(SPIComConfig) & ".ReplaceDataset", EnterExitTraceLevels.Normal)

            Using SPIReaderWriterWait.CreateWriteLock(s_LockDBAndConfig)
                Dim ServiceConfigIds As List(Of Guid)
                Dim AgentConfigIds As List(Of Guid)
                Dim ConnectionIds As List(Of Guid)

                ' Take great care validating and coercing values in ImportDB
                ValidateConfigDB(ImportDB)
                If cSPI.cSPILog.LogIsActive Then
                    If (cSPI.DebugMode OrElse m_TraceConfigChanges OrElse (cSPI.cSPILog.DetailLevel And eMultipleMsgLogDetailLevels.Detailed) <> 0) Then _
                        cSPI.cSPILog.InsertMsg("ImportDB: " & System.Environment.NewLine &
                            SPIAdoNet.DisplayDatasetRows(ImportDB, True), True, True)
                End If

                ' The import can run before any local store has been loaded, so an empty dataset
                ' is created to receive it.
                If s_DBConfig Is Nothing Then
                    s_DBConfig = New DBAgentConfig()
                End If
                ' Retrieve the GUID of the non-primary database in the imported file, so we only replace
                ' the configuration that belongs to that database.
                s_DBGuid = ImportDB.SourceDatabases.Where(Function(s) s.DBGUID <> Guid.Empty).
                    Select(Function(s) s.DBGUID).FirstOrDefault

                ' Remove any old source database rows
                If (cSPI.SPIProgramId <> SPIProgramIds.cSPIAnalyst AndAlso cSPI.SPIProgramId <> SPIProgramIds.cSPIMD5) Then

                    ' Remove ALL obsolete source databases rows, leaving only any that are being updated.
                    ' First get a list of all rows we need to remove.
                    oldsdb = (From d In s_DBConfig.SourceDatabases Where d.DBGUID <> s_DBGuid Select d).ToList()
                    ' Then remove all of them and treat the deletions just as if accepting changes. 
                    For Each drDel As DBAgentConfig.SourceDatabasesRow In oldsdb
                        drDel.Delete()
                    Next
                    ' AcceptChanges takes the deleted rows out of the table, so the later queries
                    ' and the merge do not see them. This block runs for every program except
                    ' cSPIAnalyst and cSPIMD5. When ImportDB has only Guid.Empty rows,
                    ' s_DBGuid is Guid.Empty and only the primary row survives.
                    s_DBConfig.AcceptChanges()
                End If

                ' Next we note the ServiceConfigs contained in ImportDB
                ServiceConfigIds = (From s In ImportDB.ServiceConfigs Select s.ServiceConfigId).ToList()

                ' Next find any existing ServiceConfigs not contained within ImportDB
                dr = (From s In s_DBConfig.ServiceConfigs Where Not ServiceConfigIds.Contains(s.ServiceConfigId) Select s).ToList()

                ' We will remove the unused ones now
                For Each drDel As DBAgentConfig.ServiceConfigsRow In dr
                    If (cSPI.cSPILog.LogIsActive) Then _
                        cSPI.cSPILog.InsertMsg(String.Format("Removing obsolete ServiceConfigId={0}", drDel.ServiceConfigId), True, True)
                    drDel.Delete()
                Next
                ' Each table is deleted and accepted on its own, so a failure part way leaves the
                ' earlier tables already pruned.
                s_DBConfig.AcceptChanges()

                ' Do the same for agent configs
                AgentConfigIds = (From a In ImportDB.AgentConfigs Select a.AgentConfigId).ToList()

                ar = (From c In s_DBConfig.AgentConfigs Where Not AgentConfigIds.Contains(c.AgentConfigId) Select c).ToList()
                For Each drDel As DBAgentConfig.AgentConfigsRow In ar
                    If cSPI.cSPILog.LogIsActive Then
                        cSPI.cSPILog.InsertMsg(String.Format("Removing obsolete AgentConfigId={0}, BindingType={1}, PortNumber={2}",
                            drDel.AgentConfigId, CType(drDel.BindingType, BindingTypes), drDel.PortNumber), True, True)
                    End If
                    drDel.Delete()
                Next
                s_DBConfig.AcceptChanges()

                ' Connections between different service configs (only used for multi-database versions of these tools)
                ConnectionIds = (From a In ImportDB.AgentConnections Where a.SourceServiceConfigId <> a.DestServiceConfigId Select a.ConnectionId).ToList()
                ' ConnectionIds leaves out imported connections whose source and destination are
                ' the same service config, so every existing connection is deleted unless it is an
                ' imported cross-config connection. Imported self-connections come back in the
                ' merge below.
                aRows = (From a In s_DBConfig.AgentConnections Where Not ConnectionIds.Contains(a.ConnectionId) Select a).ToList()
                For Each drDel As DBAgentConfig.AgentConnectionsRow In aRows
                    If cSPI.cSPILog.LogIsActive Then
                        cSPI.cSPILog.InsertMsg(String.Format("Removing obsolete ConnectionId={0}",
                            drDel.ConnectionId), True, True)
                    End If
                    drDel.Delete()
                Next
                s_DBConfig.AcceptChanges()

                ' Rows absent from ImportDB were deleted and accepted above, so after this merge
                ' the tables hold the imported rows plus the surviving local ones. With
                ' preserveChanges False, imported values overwrite rows that have the same primary
                ' key.
                s_DBConfig.Merge(ImportDB, False)
                s_DBConfig.AcceptChanges()
                If (cSPI.cSPILog.LogIsActive) Then
                    If (cSPI.DebugMode OrElse m_TraceConfigChanges OrElse (cSPI.cSPILog.DetailLevel And eMultipleMsgLogDetailLevels.Detailed) <> 0) Then _
                        cSPI.cSPILog.InsertMsg("Merged configuration data: " &
                            System.Environment.NewLine & SPIAdoNet.DisplayDatasetRows(s_DBConfig, True), True, True)
                End If

                ' Next, remove any obsolete service config references
                RemoveObsoleteServiceConfigClasses()

                ' Make sure each service config is claimed by its computer
                cs = New List(Of ServiceConfig)(s_ServiceConfigs.Values)
                ' The loop runs over a copy of the dictionary values, so changes to
                ' s_ServiceConfigs made during the loop cannot break the enumeration.
                For Each SVC As ServiceConfig In cs
                    ' Drops the old row reference, which may point at a row deleted or replaced by
                    ' the merge, before the destination configs are rebuilt.
                    SVC._ServiceConfigsRow = Nothing
                    SVC.BuildDestinationConfigs(True)

                    ' If the computer config changed as a result of the move, then we will release the previous computerconfig
                    ' and force a refresh on the new hardware
                    m_ComputerConfigs.Remove(SVC.ComputerName.ToUpperInvariant)
                    FindOrCreateComputerConfig(SVC.ComputerName)
                Next

            End Using
        Catch ex As Exception
            ' Rethrows with the original stack once the error is attached. The Finally block pairs
            ' SPIExit with the SPIEnter above on every path.
            SPI_AssertErrAttach(ex, "", "")
            Throw
        Finally
            cSPI.SPIExit(nEnter)
        End Try

    End Sub

    Private Sub RemoveObsoleteServiceConfigClasses()
        ' Walks from the last index down so that removing an entry does not shift the entries
        ' still to be visited.
        For nInd As Integer = s_ServiceConfigs.Count - 1 To 0 Step -1
            Dim SC As ServiceConfig = s_ServiceConfigs.Values(nInd)
            ' Only entries whose row is missing, deleted or detached are candidates for removal;
            ' the lookup below then confirms the dataset has no row with the same key.
            If SC.ServiceConfigsRow Is Nothing OrElse
                SC.ServiceConfigsRow.RowState = DataRowState.Deleted OrElse SC.ServiceConfigsRow.RowState = DataRowState.Detached Then

                Dim sKey As String = s_ServiceConfigs.Keys(nInd)
                Dim drSC = From s In s_DBConfig.ServiceConfigs Where s.ServiceConfigId.ToString = sKey
                ' The query yields True for each matching row, so FirstOrDefault is False only
                ' when no ServiceConfigs row has this key; such an entry is dropped from the
                ' dictionary and disposed.
                If drSC.Select(Function(s) True).FirstOrDefault = False Then
                    ' Is this service config currently in the database? If not, then delete it
                    s_ServiceConfigs.Remove(s_ServiceConfigs.Keys(nInd))
                    SC.Dispose()
                End If
            End If
        Next
    End Sub
#End Region
#Region "XML Data Store Maint"
    ''' <summary>Delete the XML Database, and reset members variables so iit can be recreated if nec</summary>
    Public Sub DeleteXMLDatabase(clsSPI As SPIBase)
        Dim nEnter As Integer

        Try
            nEnter = cSPI.SPIEnter(NameOf(SPIComConfig) & ".DeleteXMLDatabase", EnterExitTraceLevels.Normal)
            Using LockConfig = SPIReaderWriterWait.CreateWriteLock(s_LockDBAndConfig)
                If File.Exists(ConfigPath) Then
                    File.Delete(ConfigPath)
                End If
                ' Both in-memory copies are emptied along with the file, so nothing from the
                ' deleted store stays in use. Each ServiceConfig is disposed, as on removal.
                For Each SC In s_ServiceConfigs.Values.ToList
                    SC.Dispose()
                Next
                s_ServiceConfigs.Clear()
                s_DBConfig.Clear()
            End Using

        Catch ex As Exception
            ' No assertion here, to prevent a popup at startup of the primary svc.
            cSPI.SPI_ErrAttach(0, "", False, -1, False, EventSeverity.None, EventCategory.None, ex, "")
            Throw
        Finally
            cSPI.SPIExit(nEnter)
        End Try

    End Sub

    ''' <summary>Load the XML configuration file into the s_DBConfig dataset</summary>
    Private Sub LoadLocalXMLDB()
        Dim nEnter As Integer

        Try
            nEnter = cSPI.SPIEnter(NameOf(SPIComConfig) & ".LoadLocalXMLDB", EnterExitTraceLevels.Normal)
            Using LockConfig = SPIReaderWriterWait.CreateWriteLock(s_LockDBAndConfig)
                If cSPI.ProductCategory = ProductCategories.cSPIAddIn Then
                    Throw New ApplicationException(SPI_Msg(eSPI_Msg.MsgSPI_AddinCantHaveConfigDB))
                End If

                ' Read the configuration from a previously persisted XML file.
                cSPI.cSPILog.InsertMsg($"Reading configuration from {ConfigPath}", True, True)
                s_DBConfig = New DBAgentConfig

                If (File.Exists(ConfigPath)) Then
                    ' Constraints are off while reading so the rows can load in any order. Turning
                    ' them back on checks the whole dataset, and a violation lands in the Catch
                    ' below.
                    s_DBConfig.EnforceConstraints = False
                    s_DBConfig.Clear()
                    Try
                        s_DBConfig.ReadXml(ConfigPath, System.Data.XmlReadMode.Auto)
                        s_DBConfig.EnforceConstraints = True
                    Catch ex As Exception
                        SPI_AssertNotify(ex, SPI_Msg(eSPI_Msg.MsgSPIDB_BadXMLConfig) & SPI_Msg(eSPI_Msg.MsgSPIDB_RecreateXMLConfig) &
                                         SPI_Msg(eSPI_Msg.MsgSPIDB_ConfigLostWarning), "")

                        ' Don't worry about any exceptions.  Just clear the configuration.
                        s_DBConfig.Clear()
                        ' The dataset is empty after Clear, so turning constraints back on here
                        ' cannot fail.
                        s_DBConfig.EnforceConstraints = True
                    End Try

                    ' Did we read any service configurations?
                    If (s_DBConfig.ServiceConfigs.Rows.Count = 0) Then
                        ' A store with no service configurations is deleted and replaced by an
                        ' empty dataset. The defaults created below are then written as a new
                        ' file.
                        File.Delete(ConfigPath)
                        s_DBConfig = New DBAgentConfig()
                    Else
                        ' Accepting the loaded rows means HasChanges below reports only the rows
                        ' added in this method. Rows read from the file alone never trigger a
                        ' rewrite.
                        s_DBConfig.AcceptChanges()

                        ' Trace the configuation
                        If (cSPI.cSPILog.LogIsActive) Then _
                            cSPI.cSPILog.InsertMsg("XML dataset as loaded: " &
                                System.Environment.NewLine & SPIAdoNet.DisplayDatasetRows(s_DBConfig, True), True, True)

                        ' Make sure the database is valid
                        ValidateConfigDB(s_DBConfig)
                    End If
                Else
                    cSPI.cSPILog.InsertMsg("No database found. Creating new database. ", True, True)
                    s_DBConfig.Clear()
                End If

                ' Are we running on a workstation?
                Dim VerInfo As New OSVERSIONINFOEX
                ' The size field has to be set before the call. A workstation gets
                ' SuppressWatchdogMonitoring on its default service config.
                VerInfo.dwOSVersionInfoSize = Marshal.SizeOf(VerInfo)
                GetVersionEx(VerInfo)
                Dim bIsWorkstation As Boolean = (VerInfo.wProductType = OSProductTypes.VER_NT_WORKSTATION)

                ' Add the primary database record if it doesn't exist. (E.g. add it the first time we create it)
                Dim PrimaryDatabaseRow As DBAgentConfig.SourceDatabasesRow =
                        s_DBConfig.SourceDatabases.FindByDBGUID(Guid.Empty) ' this is the primary db guid
                ' The primary (local) database always has DBGUID Guid.Empty. Its row is created
                ' once and then kept, because imports only remove rows with a different GUID.
                If PrimaryDatabaseRow Is Nothing Then
                    PrimaryDatabaseRow = s_DBConfig.SourceDatabases.NewSourceDatabasesRow()
                    PrimaryDatabaseRow.AlterDate = DateTime.UtcNow
                    PrimaryDatabaseRow.DBDateZero = SPIBase.DBDateZero
                    PrimaryDatabaseRow.DBGUID = Guid.Empty
                    PrimaryDatabaseRow.Description = "Local Definitions"
                    PrimaryDatabaseRow.Flags = 0
                    PrimaryDatabaseRow.PublicKey = ""
                    PrimaryDatabaseRow.Reg1 = ""
                    PrimaryDatabaseRow.Reg2 = ""
                    PrimaryDatabaseRow.SchemaVersion = DBSchemaVersion

                    s_DBConfig.SourceDatabases.AddSourceDatabasesRow(PrimaryDatabaseRow)
                End If
                ' Saves here so that a new primary row is persisted even when the return below
                ' skips the rest.
                If s_DBConfig.HasChanges Then WriteXMLDatabase()

                ' Now look for a matching row. If not present, then add the new row
                Dim DR As DBAgentConfig.ServiceConfigsRow = (From s In s_DBConfig.ServiceConfigs
                                                             Where s.ComputerName.ToUpperInvariant = MachineName.LocalMachine.ComputerNameUpper And
                                                                         s.DBGUID = Guid.Empty
                                                             Select s).FirstOrDefault
                ' The defaults below are created only when this computer has no service config in
                ' the primary database. Names are compared in upper case.
                If (DR IsNot Nothing) Then Return

                ' If we didn't find a row, then assign a random configuration ID
                DR = s_DBConfig.ServiceConfigs.NewServiceConfigsRow

                With DR
                    .AgentOptions = 0
                    .AlterDate = DateTime.UtcNow
                    .AlterUser = "System"
                    .CertFindType = Security.Cryptography.X509Certificates.X509FindType.FindByTimeNotYetValid
                    .CertMatchValue = ""
                    .ComputerName = MachineName.LocalMachine.ComputerName
                    .DBGUID = Guid.Empty   ' This is the primary database, so give it the NULL Guid Id
                    .DestLimitBytesPerMS = 0
                    .Flags = 0

                    ' 918454 - We must suppress watchdog monitoring by default on workstations
                    If bIsWorkstation Then .Flags = .Flags Or ServiceFlagValues.SuppressWatchdogMonitoring

                    ' 12/28/2015, Bug #1089873: An AddIn operating in SQL TraceAll mode needs to retrieve
                    ' additional columns for the invariant row.
                    If cSPI.SPIProgramId = SPIProgramIds.cSPIAnalystXL OrElse cSPI.SPIProgramId = SPIProgramIds.cSPIAnalystWin OrElse
                       cSPI.SPIProgramId = SPIProgramIds.cSPIMD5 Then .Flags = .Flags Or ServiceFlagValues.SQLTraceAllInvariants

                    .MaxDiskBusy = 0
                    .MaxFileCopies = 0
                    .SendIPAddress = ""
                    .ServerId = 0
                    ' A new random ID per created config, so two machines that build defaults
                    ' never share a ServiceConfigId.
                    .ServiceConfigId = Guid.NewGuid
                    .SID = ""
                    .SystemLimitBytesPerMS = 0.0R
                    .SystemLimitPercentOfNet = 1.0R
                    .TimeoutSeconds = 0
                    .TracePath = ""
                    .VersionMajor = 0
                    .VersionMinor = 0
                End With

                ' Add the service config row
                s_DBConfig.ServiceConfigs.AddServiceConfigsRow(DR)

                ' Add the connection config
                If (DR.Flags And ServiceFlagValues.SQLTraceAllInvariants) = 0 AndAlso AllowDefaultLocalConnections Then
                    ' We will add support for local connections, at least for a local consumer, so that legacy
                    ' applications work unchanged *unless* the user has configured a specific Consumer (e.g.
                    ' This is a syscp Service or somesuch.
                    Dim LocalACRow As DBAgentConfig.AgentConfigsRow = s_DBConfig.AgentConfigs.NewAgentConfigsRow()

                    ' First default connection: inbound and outbound, by computer name, with the
                    ' default encryption type. It is skipped for SQLTraceAllInvariants programs
                    ' and when AllowDefaultLocalConnections is False.
                    With LocalACRow
                        .AccessName = MachineName.LocalMachine.ComputerName
                        .AgentConfigId = Guid.NewGuid
                        .AlterDate = DateTime.UtcNow
                        .AlterUser = "System"
                        .BindingType = BindingTypes.Computer_Name
                        .EncryptionType = ConnectionConfig.DefaultConfigEncryptionType
                        .Flags = AgentConnectionFlags.Inbound Or AgentConnectionFlags.Outbound
                        .LimitBytesPerMS = 0.0
                        .LimitPercentOfNet = 1.0
                        .PortNumber = 0
                        .ProductId = 0
                        ' Both connection rows belong to the service config row added above.
                        .ServiceConfigId = DR.ServiceConfigId
                        .TimeoutSeconds = 0
                    End With
                    s_DBConfig.AgentConfigs.AddAgentConfigsRow(LocalACRow)

                    LocalACRow = s_DBConfig.AgentConfigs.NewAgentConfigsRow()
                    ' IMPORTANT NOTE:
                    ' This entry supports the best MFT cSPIAnalyst->cSPICollector connection method. This supports local and remote connections
                    ' using the actual machine name, instead of localhost. This eliminates the reason to have both Friendly AND Actual computer
                    ' names.  This second connection entry was inserted strictly as a convenience for the customer so down-level versions of
                    ' cSPIAnalyst will connect to their (newly-upgraded) up-level cSPIGate (normal GUI) version.  The down-level version
                    ' will always use the local computer name to connect to cSPICollector [even if cSPICollector is running remotely].
                    '
                    With LocalACRow
                        ' Second default connection: same computer name, inbound only and with no
                        ' encryption, for older Analyst versions that connect by the local
                        ' computer name.
                        .AccessName = MachineName.LocalMachine.ComputerName
                        .AgentConfigId = Guid.NewGuid
                        .AlterDate = DateTime.UtcNow
                        .AlterUser = "System"
                        .BindingType = BindingTypes.Computer_Name
                        .EncryptionType = CInt(eEncryptionTypes.None)
                        .Flags = AgentConnectionFlags.Inbound
                        .LimitBytesPerMS = 0.0
                        .LimitPercentOfNet = 1.0
                        .PortNumber = 0
                        .ProductId = 0
                        .ServiceConfigId = DR.ServiceConfigId
                        .TimeoutSeconds = 0
                    End With
                    s_DBConfig.AgentConfigs.AddAgentConfigsRow(LocalACRow)
                End If

                ' Be sure to save our first read, if any changes were made
                If s_DBConfig.HasChanges Then WriteXMLDatabase()
            End Using

        Catch ex As Exception
            SPI_AssertErrAttach(ex, "", "")
            Throw
        Finally
            cSPI.SPIExit(nEnter)
        End Try
    End Sub

#End Region
#Region "Utilities"
    ''' <summary>Report whether any connections have been defined</summary>
    Public ReadOnly Property HasConnectionsDefined As Boolean
        Get
            Using SPILock = SPIReaderWriterWait.CreateReadLock(s_LockDBAndConfig)
                ' Any row with a non-empty AgentConfigId gives True. With no such rows,
                ' FirstOrDefault of Boolean gives False.
                Return (From a In s_DBConfig.AgentConfigs Where a.AgentConfigId <> Guid.Empty Select True).FirstOrDefault()
            End Using
        End Get
    End Property

    ''' <summary>Validate all nested DataRow objects and perform translations between legacy key values and new
    ''' values.</summary>
    Public Overloads Function UpdateConfiguration(DBUpdates As DBAgentConfig, ByRef NewItems As List(Of String)) As Boolean
        ' Passes False for the middle argument of the three-parameter overload. NewItems is passed
        ' on by reference.
        Return UpdateConfiguration(DBUpdates, False, NewItems)
    End Function

#End Region
End Class
