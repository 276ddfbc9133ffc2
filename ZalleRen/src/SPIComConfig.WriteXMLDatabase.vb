' Saves the shared configuration dataset to the XML file at ConfigPath, keeping only the parts
' that belong to the local machine. WriteXMLDatabase holds the write lock on s_LockDBAndConfig for
' the whole job. It makes sure s_DBConfig has a local SourceDatabases row keyed by Guid.Empty,
' then prunes a copy, so the shared dataset keeps all its rows. The pruned copy is written to a
' temporary file, which then replaces the config file.
Imports System.IO
Imports ZalleRen.DBAgentConfig
Imports SPIDBLib.SPIAdoNet
Imports SPIStdBaseLib.SPIBase
Imports SPIStdBaseLib.SPIBase.tCSECDiagnosticsKey
Imports SPIStdBaseWLib.MachineName
Imports SPIStdEnumLib.MFTEnums

Partial Public Class SPIComConfig
	Implements IDisposable

	Public Sub WriteXMLDatabase()
		Dim _level As Integer
		Try
			' The level returned here goes to SPIExit in the Finally block, which also runs when
			' the MFT check below leaves early.
			_level = cSPI.SPIEnter("SPIComConfig.WriteXMLDatabase")

			'DoCompileConditional FileSPICom
			If cSPI.ProductCategory = ProductCategories.MFT Then Exit Sub
			'EndFile

			Using writeLock As SPIStdBaseLib.SPIReaderWriterWait = SPIStdBaseLib.SPIReaderWriterWait.CreateWriteLock(s_LockDBAndConfig)
				'DoCompileConditional FileLockAndCopy
				If s_DBConfig.SourceDatabases.FindByDBGUID(Guid.Empty) Is Nothing Then
					Dim newSourceDBResult = s_DBConfig.SourceDatabases.NewSourceDatabasesRow()
					' The row gets zero flags, empty keys and the current schema version. It is
					' added only when no Guid.Empty row exists, so the dataset holds at most one
					' local row.
					With newSourceDBResult : .AlterDate = Date.UtcNow : .DBDateZero = SPIBase.DBDateZero : .DBGUID = Guid.Empty : .Description = "Local Definitions" : .Flags = 0 : .PublicKey = "" : .Reg1 = "" : .Reg2 = "" : .SchemaVersion = DBSchemaVersion : End With
					s_DBConfig.SourceDatabases.AddSourceDatabasesRow(newSourceDBResult)
				End If

				' Commits pending changes in the shared dataset, including a newly added local
				' row, so the copy starts with every row unchanged.
				s_DBConfig.AcceptChanges()
				' All later deletions act on this copy only; s_DBConfig keeps every row.
				Dim SENECADB As DBAgentConfig = CType(s_DBConfig.Copy(), DBAgentConfig)

				'remove non-local SrcDB's
				For Each srcdb In (From d In SENECADB.SourceDatabases Where d.DBGUID <> Guid.Empty Select d).ToList
					srcdb.Delete()
				Next
				' Delete only marks rows as deleted; AcceptChanges removes them, so later queries
				' never read fields of a deleted row, which would throw.
				SENECADB.AcceptChanges()

				'remove non-local ServiceConfigs
				If cSPI.SPIProgramId = SPIProgramIds.ComService AndAlso Not cSPI.ProductCategory = ProductCategories.MFTAgent AndAlso Not cSPI.ProductCategory = ProductCategories.SCAgent Then

					' If no ServiceConfig matches this computer's name, FirstOrDefault gives
					' Guid.Empty. The loops below then drop every ServiceConfig and
					' AgentConnection whose id is not Guid.Empty.
					Dim ActiveServiceConfig As Guid = (From s In SENECADB.ServiceConfigs Where s.ComputerName.ToUpperInvariant = MachineName.LocalMachine.ComputerNameUpper Select s.ServiceConfigId).FirstOrDefault

					'Find all AgentConnections that connect to our ServiceConfig
					Dim OurListeningAgentConfigs = (From c In SENECADB.AgentConnections Where c.DestServiceConfigId = ActiveServiceConfig Select c.DestServiceConfigId).Distinct.ToList
					'Find all AgentConnections that our ListeningAgentConfigs route to
					Dim ListeningForwardingAgentConfigs = (From c In SENECADB.AgentConnections Where OurListeningAgentConfigs.Contains(c.AgentConfigId) Select c.RouteAgentConfigId).Distinct.ToList
					For Each cfg In ListeningForwardingAgentConfigs
						If Not OurListeningAgentConfigs.Contains(cfg) Then OurListeningAgentConfigs.Add(cfg)
					Next

					For Each serviceConfig In (From s In SENECADB.ServiceConfigs Where Not (s.ServiceConfigId = ActiveServiceConfig) Select s).ToList
						serviceConfig.Delete()
					Next
					SENECADB.AcceptChanges()

					For Each agentConnection In (From c In SENECADB.AgentConnections Where Not (c.DestServiceConfigId = ActiveServiceConfig) Select c).ToList
						agentConnection.Delete()
					Next
					SENECADB.AcceptChanges()
				End If


				For Each agentConfig In (From a In SENECADB.AgentConfigs Where a.BindingType = SPIBase.tBindingType.OtherAgent Select a).ToList
					agentConfig.Delete()
				Next

				SENECADB.AcceptChanges()

				'remove AgentConfig that are not connected to the local ServiceConfig
				Dim deleteListenersWithoutServices As Boolean = True
				' Only listeners flagged as having no service are removed; the other agents, and the
				' connections that cascade from them, are saved.
				For Each agentConfigId In (From a In SENECADB.AgentConfigs Where (deleteListenersWithoutServices AndAlso a.Flags = (Flag.HasService + Flag.BindingTypeListener)) Select id = a.AgentConfigId).ToList
					' Flags must equal the sum exactly, so a row with any further bit set is not
					' matched and is kept.
					Dim agentConfig = SENECADB.AgentConfigs.FindByAgentConfigId(agentConfigId)
					If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg(String.Format("Removing AgentConfigs for AgentConfigId={0}, Flags={1}, ServiceConfigId={2}", agentConfig.AgentConfigId, CType(agentConfig.Flags, AgentConfig_Flags).ToString, agentConfig.ServiceConfigId.ToString), True, True)
					agentConfig.Delete()
				Next

				SENECADB.AcceptChanges()

				'remove ServiceConfigs that are not for the local machine
				For Each serviceConfigId In (From s In SENECADB.ServiceConfigs Group Join a In SENECADB.AgentConfigs On s.ServiceConfigId Equals a.ServiceConfigId Into ag = Group Where ag.Count = 0 And (s.Flags And Server_ServiceConfigsFlags.ServiceConfigsFlag_Local) = 0 Select id = s.ServiceConfigId).ToList
					' Only ServiceConfigs with no AgentConfigs left and ServiceConfigsFlag_Local clear
					' reach here, and those for this machine are kept.
					Dim serviceConfig = SENECADB.ServiceConfigs.FindByServiceConfigId(serviceConfigId)
					' Upper-casing the row's name with ToUpperInvariant makes the match
					' case-insensitive, so "host1" matches a local name of "HOST1".
					If Not (serviceConfig.ComputerName.ToUpperInvariant = MachineName.LocalMachine.ComputerNameUpper) Then
						If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg(String.Format("Removing ServiceConfigs for ComputerName={0}, ServiceConfigId={1}", serviceConfig.ComputerName, serviceConfig.ServiceConfigId.ToString), True, True)
						serviceConfig.Delete()
					End If
				Next
				SENECADB.AcceptChanges()

				'remove all pre-2.00.10 HostP1 names 
				For Each netAdapter In (From h In SENECADB.NetAdapters Where (h.Flags And 3) = 0 Select h).ToList
					netAdapter.Delete()
				Next
				SENECADB.AcceptChanges()

				Dim FolderPath As String = cSPI.SPI_GetDirFromPath(ConfigPath, False)
				If Not Directory.Exists(FolderPath) Then Directory.CreateDirectory(FolderPath)
				' Writing to a temporary file first leaves the existing config untouched if
				' WriteXml fails.
				Dim WriteFilePath As String = ConfigPath & ".tmp"
				If File.Exists(WriteFilePath) Then File.Delete(WriteFilePath)

				'DoCompileConditional FileLockAndCopy
				ForceAllUTCTimes(SENECADB)
				'Don't accidentally write any public PrivateKeys locally!
				SENECADB.SourceDatabases(0).PublicKey = ""
				SENECADB.AcceptChanges()
				' IgnoreSchema writes only the data with no inline schema, so whatever reads the
				' file must supply the schema itself.
				SENECADB.WriteXml(WriteFilePath, XmlWriteMode.IgnoreSchema)
				Dim FilePath As String = ConfigPath
				If File.Exists(FilePath) Then File.Delete(FilePath)
				' File.Move fails if the target exists, which is why the old file is deleted
				' first.
				File.Move(WriteFilePath, FilePath)
				If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg(String.Format("XML dataset saved to '{0}': ", FilePath) & Environment.NewLine & DisplayDatasetRows(SENECADB, True), True, True)
				'EndFile
			End Using
		Catch ex As Exception
			' The exception is attached to the diagnostics and then rethrown, so callers still see
			' the failure.
			cSPI.SPI_ErrAttach(, , , , , , , ex)
			Throw
		Finally
			cSPI.SPIExit(_level)
		End Try

	End Sub

End Class
