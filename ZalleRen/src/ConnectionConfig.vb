' Wraps one agent configuration row, and optionally one agent connection row, from the shared
' configuration dataset as a bindable object for the WPF UI and for building service endpoint
' addresses. Connection-level settings such as throttle limits, timeout and access name read and
' write the connection row when one is attached and fall back to the configuration row otherwise.
' Binding, port, encryption and flags always live on the configuration row. Row access goes
' through the owning service configuration's shared reader/writer lock. Rows that become deleted
' or detached are replaced, the configuration row by a saved snapshot or an id lookup and the
' connection row by a lookup on its remembered ConnectionId. Setters raise PropertyChanged for the
' property itself and for derived properties such as ListDisplay.
Imports System.ComponentModel
Imports System.Linq
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.ServiceModel
Imports System.Text
Imports System.Windows
Imports SPIDBLib
Imports SPILicenseLib
Imports SPIStdBaseLib
Imports SPIStdBaseWLib
Imports SPIStdEnumLib

''' <summary>
''' One listen or destination endpoint of a ServiceConfig, exposed through INotifyPropertyChanged so
''' bound views refresh when its rows are edited through these properties.
''' </summary>
Public Class ConnectionConfig
	Implements INotifyPropertyChanged

	''' <summary>
	''' Passed to the enter/exit tracing as the prefix of the method name.
	''' </summary>
	Const ModuleName As String = "ConnectionConfig"

	''' <summary>
	''' Owning service configuration; it supplies the shared lock s_LockDBAndConfig, the dataset
	''' s_DBConfig, the computer name and the port and product defaults, so it must be assigned
	''' before any row property is touched.
	''' </summary>
	Private m_ServiceConfig As ServiceConfig

	Public Shared ReadOnly Property DefaultEncryptionType As MFTEnums.EncryptionTypes
		Get
			Return MFTEnums.EncryptionTypes.WindowsDefaults
		End Get
	End Property
	Public Shared ReadOnly Property DefaultConfigEncryptionType As MFTEnums.EncryptionTypes
		Get
			Return MFTEnums.EncryptionTypes.Cert_Des_RsaSender2048_SignatureFirst
		End Get
	End Property
	Public Shared ReadOnly Property DefaultTimeoutSeconds As Integer
		Get
			Return 90
		End Get
	End Property

	''' <summary>
	''' Built lazily on first read and then reused for the rest of the process.
	''' </summary>
	Private Shared _DisplayEncryptionTypes As SortedDictionary(Of MFTEnums.EncryptionTypes, String)
	Public Shared ReadOnly Property DisplayEncryptionTypes As SortedDictionary(Of MFTEnums.EncryptionTypes, String)
		Get
			' The dictionary is sorted by enum value, so a list bound to it shows the encryption
			' choices in enum order rather than in the order they are added below.
			If _DisplayEncryptionTypes Is Nothing Then
				_DisplayEncryptionTypes = New SortedDictionary(Of MFTEnums.EncryptionTypes, String)
				' Each value joins a first message-table string and a second line with a line
				' break; most entries also append the same trailing message after the second line.
				With _DisplayEncryptionTypes
					.Add(MFTEnums.EncryptionTypes.PlainText, SPI_Msg(5730) & Environment.NewLine & SPI_Msg(5731)) 'No Encryption - fastest alternative (least secure).
					.Add(MFTEnums.EncryptionTypes.Cert_Des_RsaSender2048_SignatureFirst, SPI_Msg(5733) & Environment.NewLine & SPI_Msg(4595) & SPI_Msg(5734)) 'Industry standard for communicating securely with a secure web Server (HTTPS prefix).
					.Add(MFTEnums.EncryptionTypes.Cert_Rij256_RsaSender2048_SignatureFirst, SPI_Msg(4596) & Environment.NewLine & SPI_Msg(4597) & SPI_Msg(5734)) 'Better encryption
					.Add(MFTEnums.EncryptionTypes.Cert_Rij256_RsaSender2048_SecurePassword, SPI_Msg(4598) & Environment.NewLine & SPI_Msg(4599) & SPI_Msg(5734)) 'Similar to above but encrypts again with a user provided password (move slower).
					.Add(MFTEnums.EncryptionTypes.Cert_Rij256_RsaSender2048_HashedPassword, SPI_Msg(4600) & Environment.NewLine & SPI_Msg(4601) & SPI_Msg(5734)) 'Similar to above but authenticates the message with a hashed password(moves slower). 
					.Add(MFTEnums.EncryptionTypes.Sign_Rij256_RsaSender2048_SignatureFirst, SPI_Msg(4602) & Environment.NewLine & SPI_Msg(4603) & SPI_Msg(5734)) 'Similar to above but signs the message first (stronger).
					.Add(MFTEnums.EncryptionTypes.Sign_Rij256_RsaSender2048_SecurePassword, SPI_Msg(4604) & Environment.NewLine & SPI_Msg(4605) & SPI_Msg(5734)) 'Similar to above but encrypts again with a user provided password. 
					.Add(MFTEnums.EncryptionTypes.Sign_Rij256_RsaSender2048_HashedPassword, SPI_Msg(4606) & Environment.NewLine & SPI_Msg(4607) & SPI_Msg(5734)) 'Similar to above but authenticates the message with a hashed password. Most secure option available.
					.Add(MFTEnums.EncryptionTypes.Cert_Des_DssSender1024_SignatureLast, SPI_Msg(4608) & Environment.NewLine & SPI_Msg(4609) & SPI_Msg(5734))
					.Add(MFTEnums.EncryptionTypes.TLS, SPI_Msg(5735) & Environment.NewLine & SPI_Msg(5736) & SPI_Msg(5737))
					.Add(MFTEnums.EncryptionTypes.WindowsDefaults, SPI_Msg(5738) & Environment.NewLine & SPI_Msg(5731))
					.Add(MFTEnums.EncryptionTypes.DoNotSend, SPI_Msg(4203) & Environment.NewLine & SPI_Msg(4610) & SPI_Msg(6944))
				End With
			End If
			Return _DisplayEncryptionTypes
		End Get
	End Property
	''' <summary>
	''' Gives a compact label for list displays, where the full texts in DisplayEncryptionTypes are
	''' too long.
	''' </summary>
	Public Shared Function EncryptionShortName(EncryptionType As MFTEnums.EncryptionTypes) As String
		If EncryptionType = MFTEnums.EncryptionTypes.TLS Then
			Return SPI_Msg(6946)	'TLS
		ElseIf EncryptionType = MFTEnums.EncryptionTypes.WindowsDefaults Or EncryptionType = MFTEnums.EncryptionTypes.PlainText Then
			Return SPI_Msg(6947)	'Windows Defaults
		ElseIf EncryptionType = MFTEnums.EncryptionTypes.DoNotSend Then
			Return SPI_Msg(6945)	'No Encryption
		End If
		' Every other type is shown by its enum member name, for example
		' Sign_Rij256_RsaSender2048_HashedPassword.
		Return EncryptionType.ToString
	End Function

	Public Property LastDestFailureTime As Date = SPIBase.DBDateZero
	Public ReadOnly Property PortDescription As String
		Get
			Return m_ServiceConfig.clsSPIComConfig.PortDescription
		End Get
	End Property
	''' <summary>
	''' Routing is needed only when a connection row exists and names a routing service other than
	''' its destination service; a configuration without a connection never routes.
	''' </summary>
	Public ReadOnly Property NeedRoutingService As Boolean
		Get
			' The field is tested rather than the property so that a configuration created without
			' a connection does not trigger a reload lookup.
			If _AgentConnection IsNot Nothing Then
				Return (AgentConnection.RouteServiceConfigId <> AgentConnection.DestServiceConfigId)
			End If
			Return False
		End Get
	End Property
	''' <summary>
	''' Without a connection the endpoint routes through its own service, so its own ServiceConfigId
	''' is returned.
	''' </summary>
	Public ReadOnly Property RouteServiceConfigId As Guid
		Get
			If _AgentConnection Is Nothing Then
				Return m_ServiceConfig.ServiceConfigId
			Else
				Return AgentConnection.RouteServiceConfigId
			End If
		End Get
	End Property

	''' <summary>
	''' Performance and priority values exist only on connection rows: the getter returns a fixed
	''' default (100 here) and the setter does nothing when no connection is attached.
	''' </summary>
	Public Property Priority As Byte
		Get
			If _AgentConnection Is Nothing Then
				Return 100
			Else
				Return AgentConnection.Priority
			End If
		End Get
		Set(value As Byte)
			If AgentConnection IsNot Nothing Then
				If value <> AgentConnection.Priority Then
					AgentConnection.Priority = value
					OnPropertyChanged("Priority")
				End If
			End If
		End Set
	End Property
	''' <summary>
	''' Same pattern as Priority, with 0 as the value reported when no connection is attached.
	''' </summary>
	Public Property Compression As Byte
		Get
			If _AgentConnection Is Nothing Then
				Return 0
			Else
				Return AgentConnection.Compression
			End If
		End Get
		Set(value As Byte)
			If _AgentConnection IsNot Nothing Then
				If value <> AgentConnection.Compression Then
					AgentConnection.Compression = value
					OnPropertyChanged("Compression")
				End If
			End If
		End Set
	End Property
	''' <summary>
	''' Reports the database zero date when no connection is attached, as if no test has been run.
	''' </summary>
	Public Property PerformanceTestDate As Date
		Get
			If _AgentConnection Is Nothing Then
				Return SPIBase.DBDateZero
			Else
				Return AgentConnection.PerformanceTestDate
			End If
		End Get
		Set(value As Date)
			If _AgentConnection IsNot Nothing Then
				If value <> AgentConnection.PerformanceTestDate Then
					AgentConnection.PerformanceTestDate = value
					OnPropertyChanged("PerformanceTestDate")
				End If
			End If
		End Set
	End Property
	Public Property Latency As Single
		Get
			If _AgentConnection Is Nothing Then
				Return 0
			Else
				Return AgentConnection.Latency
			End If
		End Get
		Set(value As Single)
			If _AgentConnection IsNot Nothing Then
				If value <> AgentConnection.Latency Then
					AgentConnection.Latency = value
					OnPropertyChanged("Latency")
				End If
			End If
		End Set
	End Property

	Public Property BestBytesPerMS As Single
		Get
			If _AgentConnection Is Nothing Then
				Return 0
			Else
				Return AgentConnection.BestBytesPerMS
			End If
		End Get
		Set(value As Single)
			If _AgentConnection IsNot Nothing Then
				If value <> AgentConnection.BestBytesPerMS Then
					AgentConnection.BestBytesPerMS = value
					OnPropertyChanged("BestBytesPerMS")
				End If
			End If
		End Set
	End Property

	'
	' DBAgentConfig tables.

	Dim _AgentConfigsRow As DBAgentConfig.AgentConfigsRow
	''' <summary>
	''' Detached copy of the last configuration row assigned, kept so readers still get values, and
	''' LoadAgentConfigsRow can still find the id, after the live row is deleted or detached from
	''' its table.
	''' </summary>
	Dim _LastAgentConfigRow As DBAgentConfig.AgentConfigsRow

	''' <summary>
	''' Reads fall back to the snapshot whenever the live row is missing, deleted or detached, so
	''' callers can keep reading while the dataset is reloaded.
	''' </summary>
	Friend Property AgentConfigsRow As DBAgentConfig.AgentConfigsRow
		Get
			Using SPIReaderWriterWait.CreateReadLock(m_ServiceConfig.clsSPIComConfig.s_LockDBAndConfig)
				If _AgentConfigsRow Is Nothing OrElse _AgentConfigsRow.RowState = DataRowState.Deleted OrElse _AgentConfigsRow.RowState = DataRowState.Detached Then
					Return _LastAgentConfigRow
				Else
					Return _AgentConfigsRow
				End If
			End Using
		End Get
		Private Set(value As DBAgentConfig.AgentConfigsRow)
			' Both the row reference and its snapshot are replaced inside one write lock, so a
			' reader never sees a new row paired with an old snapshot.
			Using SPIReaderWriterWait.CreateWriteLock(m_ServiceConfig.clsSPIComConfig.s_LockDBAndConfig)
				_AgentConfigsRow = value
				If value IsNot Nothing AndAlso m_ServiceConfig.clsSPIComConfig.s_DBConfig IsNot Nothing Then
					' NewAgentConfigsRow creates a row that is not added to the table; CopyDataRow
					' fills it, so the snapshot survives later removal of the live row.
					_LastAgentConfigRow = m_ServiceConfig.clsSPIComConfig.s_DBConfig.AgentConfigs.NewAgentConfigsRow
					SPIAdoNet.CopyDataRow(m_ServiceConfig.clsSPIComConfig.s_DBConfig.AgentConfigs, value, _LastAgentConfigRow)
				End If
			End Using
			' Logging runs after the write lock is released and reads back through the getter, so
			' it reports the snapshot if the new row is already unusable.
			If cSPI.cSPILog.LogIsActive Then
				If AgentConfigsRow IsNot Nothing Then
					cSPI.cSPILog.InsertMsg($"m_AgentConfigsRow: ComputerName={m_ServiceConfig.ComputerName}, AgentConfigId={AgentConfigsRow.AgentConfigId}, AccessName={AgentConfigsRow.AccessName}", True, True)
				Else
					cSPI.cSPILog.InsertMsg($"m_AgentConfigsRow: ComputerName={m_ServiceConfig.ComputerName}, set to Nothing", True, True)
				End If
			End If
		End Set
	End Property

	''' <summary>
	''' Replaces a live configuration row that has become missing, deleted or detached with the
	''' matching row now in s_DBConfig; it needs _LastAgentConfigRow to have been set by an earlier
	''' assignment.
	''' </summary>
	Private Sub LoadAgentConfigsRow()
		Dim TraceLevel As Integer
		Try
			TraceLevel = cSPI.SPIEnter(ModuleName & "." & System.Reflection.MethodBase.GetCurrentMethod.Name, SPIBase.EnterExitTraceLevels.Loops)

			Using SPIReaderWriterWait.CreateWriteLock(m_ServiceConfig.clsSPIComConfig.s_LockDBAndConfig)
				' A row that is still attached and not deleted is left untouched, so calling this
				' repeatedly is cheap.
				If _AgentConfigsRow Is Nothing OrElse _AgentConfigsRow.RowState = DataRowState.Deleted OrElse _AgentConfigsRow.RowState = DataRowState.Detached Then
					Dim ReloadedAgentConfigsRow As DBAgentConfig.AgentConfigsRow = Nothing
					' There is only one named-pipe configuration per machine, so the first
					' NamedPipe row is taken as the replacement even if its id changed; other
					' bindings must match the old AgentConfigId exactly.
					If _LastAgentConfigRow.BindingType = MFTEnums.BindingTypes.NamedPipe Then
						ReloadedAgentConfigsRow = (From a As DBAgentConfig.AgentConfigsRow In m_ServiceConfig.clsSPIComConfig.s_DBConfig.AgentConfigs Where a.BindingType = MFTEnums.BindingTypes.NamedPipe Select a).FirstOrDefault
					Else
						ReloadedAgentConfigsRow = (From a As DBAgentConfig.AgentConfigsRow In m_ServiceConfig.clsSPIComConfig.s_DBConfig.AgentConfigs Where a.AgentConfigId = _LastAgentConfigRow.AgentConfigId Select a).FirstOrDefault
					End If
					' When no row matches, the old reference stays in place, reads keep falling
					' back to the snapshot, and the miss is only logged.
					If ReloadedAgentConfigsRow Is Nothing Then
						If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg($"AgentConfigsRow not found for AgentConfigId={_LastAgentConfigRow.AgentConfigId}", True, True)
						Return
					End If
					' Assigning through the property also refreshes the snapshot from the reloaded
					' row.
					AgentConfigsRow = ReloadedAgentConfigsRow
				End If
			End Using
		Catch ex As Exception
			' The error is annotated and rethrown, so a failed reload reaches the caller; the
			' trace exit in Finally runs either way.
			SPI_AssertErrAttach(ex, "", "")
			Throw
		Finally
			cSPI.SPIExit(TraceLevel)
		End Try
	End Sub

	''' <summary>
	''' Reads through AgentConfigsRow, so it still answers from the snapshot after the live row is
	''' deleted.
	''' </summary>
	Public ReadOnly Property AgentConfigId As Guid
		Get
			Return AgentConfigsRow.AgentConfigId
		End Get
	End Property

	''' <summary>
	''' Connection row for this endpoint; it is Nothing for a plain listen or configuration entry.
	''' </summary>
	Dim _AgentConnection As DBAgentConfig.AgentConnectionsRow
	''' <summary>
	''' Every read calls LoadAgentConnection first, so a row that was deleted or detached by a
	''' dataset reload is swapped for the current row with the same ConnectionId.
	''' </summary>
	Friend Property AgentConnection As DBAgentConfig.AgentConnectionsRow
		Get
			LoadAgentConnection()
			Return _AgentConnection
		End Get
		Set(value As DBAgentConfig.AgentConnectionsRow)
			Using SPIReaderWriterWait.CreateWriteLock(m_ServiceConfig.clsSPIComConfig.s_LockDBAndConfig)
				_AgentConnection = value
				' The id is remembered only for a non-empty value, so assigning Nothing keeps the
				' previous id and a later reload can still find that connection.
				If _AgentConnection IsNot Nothing Then
					_AgentConnectionId = _AgentConnection.ConnectionId
				End If
			End Using
		End Set
	End Property

	''' <summary>
	''' ConnectionId of the last connection row assigned; it is the lookup key LoadAgentConnection
	''' uses after the row object goes stale.
	''' </summary>
	Dim _AgentConnectionId As Guid
	''' <summary>
	''' Double-checked reload: a cheap read lock handles the common case of a live row, and the
	''' write lock is taken only when a lookup is needed.
	''' </summary>
	Friend Sub LoadAgentConnection()
		Try
			Using SPIReaderWriterWait.CreateReadLock(m_ServiceConfig.clsSPIComConfig.s_LockDBAndConfig)
				If _AgentConnection IsNot Nothing AndAlso _AgentConnection.RowState <> DataRowState.Deleted AndAlso _AgentConnection.RowState <> DataRowState.Detached Then
					Return
				End If
			End Using
			Using SPIReaderWriterWait.CreateWriteLock(m_ServiceConfig.clsSPIComConfig.s_LockDBAndConfig)
				' The state is tested again under the write lock because another thread may
				' already have reloaded the row between the two locks.
				If _AgentConnection Is Nothing OrElse _AgentConnection.RowState = DataRowState.Deleted OrElse _AgentConnection.RowState = DataRowState.Detached Then
					' If no row has that ConnectionId, the field becomes Nothing while
					' _AgentConnectionId is kept, so the next access retries the lookup.
					_AgentConnection = (From c As DBAgentConfig.AgentConnectionsRow In m_ServiceConfig.clsSPIComConfig.s_DBConfig.AgentConnections Where c.ConnectionId = _AgentConnectionId Select c).FirstOrDefault
					If _AgentConnection IsNot Nothing Then
						_AgentConnectionId = _AgentConnection.ConnectionId
					End If
				End If
			End Using
		Catch ex As Exception
			SPI_AssertErrAttach(ex, "", "")
			Throw
		End Try
	End Sub
	''' <summary>
	''' Returns the same AgentConfigId as the AgentConfigId property.
	''' </summary>
	Public ReadOnly Property DestinationConfigId As Guid
		Get
			Return AgentConfigsRow.AgentConfigId
		End Get
	End Property

	Public ReadOnly Property ServiceConfigId As Guid
		Get
			Return AgentConfigsRow.ServiceConfigId
		End Get
	End Property
	''' <summary>
	''' Limits are stored on the connection row when there is one, otherwise on the configuration
	''' row; with neither row the getter returns 0.
	''' </summary>
	Public Property LimitBytesPerMS As Double
		Get
			If _AgentConnection IsNot Nothing Then
				Return AgentConnection.LimitBytesPerMS
			ElseIf AgentConfigsRow Is Nothing Then
				Return 0
			End If
			Return AgentConfigsRow.LimitBytesPerMS
		End Get
		Set(value As Double)
			' Precondition: when no connection is attached the setter writes to AgentConfigsRow,
			' so that row must exist.
			If _AgentConnection IsNot Nothing Then
				If value <> AgentConnection.LimitBytesPerMS Then
					AgentConnection.LimitBytesPerMS = value
				End If
			ElseIf value <> AgentConfigsRow.LimitBytesPerMS Then
				AgentConfigsRow.LimitBytesPerMS = value
			End If
			' The notification is raised even when the value was unchanged and names LimitMbps,
			' the megabit view of the same stored value.
			OnPropertyChanged("LimitMbps")
		End Set
	End Property
	''' <summary>
	''' Stored as a fraction of the network, where 1 means 100 percent; that is also the value
	''' returned when neither row exists.
	''' </summary>
	Public Property LimitPercentOfNet As Double
		Get
			If _AgentConnection IsNot Nothing Then
				Return AgentConnection.LimitPercentOfNet
			ElseIf AgentConfigsRow Is Nothing Then
				Return 1
			End If
			Return AgentConfigsRow.LimitPercentOfNet
		End Get
		Set(value As Double)
			If _AgentConnection IsNot Nothing Then
				If value <> AgentConnection.LimitPercentOfNet Then
					AgentConnection.LimitPercentOfNet = value
				End If
			ElseIf value <> AgentConfigsRow.LimitPercentOfNet Then
				AgentConfigsRow.LimitPercentOfNet = value
			End If
			OnPropertyChanged("LimitPercent")
		End Set
	End Property
	''' <summary>
	''' Converts the stored bytes per millisecond to megabits per second: bytes × 8 gives bits per
	''' ms, which equals kilobits per second, and dividing by 1000 gives Mbps; for example 125
	''' bytes/ms → 1000 → 1 Mbps.
	''' </summary>
	Public Property LimitMbps As Double
		Get
			If _AgentConnection IsNot Nothing Then
				Return (AgentConnection.LimitBytesPerMS * 8) / 1000
			ElseIf AgentConfigsRow Is Nothing Then
				Return 0
			End If
			Return (AgentConfigsRow.LimitBytesPerMS * 8) / 1000
		End Get
		Set(value As Double)
			' Reverse conversion: for example 10 Mbps × 1000 / 8 = 1250 bytes per millisecond is
			' what gets stored.
			Dim BytesPerMS = (value * 1000) / 8
			If _AgentConnection IsNot Nothing Then
				If BytesPerMS <> AgentConnection.LimitBytesPerMS Then
					AgentConnection.LimitBytesPerMS = BytesPerMS
				End If
			ElseIf BytesPerMS <> AgentConfigsRow.LimitBytesPerMS Then
				AgentConfigsRow.LimitBytesPerMS = BytesPerMS
			End If
			OnPropertyChanged("LimitMbps")
		End Set
	End Property

	''' <summary>
	''' Percentage view of LimitPercentOfNet: a stored 0.25 reads as 25, and setting 40 stores 0.4;
	''' with neither row it reports 100.
	''' </summary>
	Public Property LimitPercent As Double
		Get
			If _AgentConnection IsNot Nothing Then
				Return AgentConnection.LimitPercentOfNet * 100
			ElseIf AgentConfigsRow Is Nothing Then
				Return 100
			End If
			Return AgentConfigsRow.LimitPercentOfNet * 100
		End Get
		Set(value As Double)
			Dim PercentOfNet = value / 100
			If _AgentConnection IsNot Nothing Then
				If PercentOfNet <> AgentConnection.LimitPercentOfNet Then
					AgentConnection.LimitPercentOfNet = PercentOfNet
				End If
			ElseIf PercentOfNet <> AgentConfigsRow.LimitPercentOfNet Then
				AgentConfigsRow.LimitPercentOfNet = PercentOfNet
			End If
			OnPropertyChanged("LimitPercent")
		End Set
	End Property

	''' <summary>
	''' Throttling controls are hidden when this configuration belongs to the local computer and
	''' shown for any other computer; the names are compared in upper case.
	''' </summary>
	Public ReadOnly Property ThrottleVisibility As Visibility
		Get
			If m_ServiceConfig.ComputerNameUpper = MachineName.LocalMachine.ComputerNameUpper Then
				Return Visibility.Collapsed
			End If
			Return Visibility.Visible
		End Get
	End Property

	''' <summary>
	''' Unlike DefaultTimeoutSeconds, the value reported when neither row exists is 0.
	''' </summary>
	Public Property TimeoutSeconds As Integer
		Get
			If _AgentConnection IsNot Nothing Then
				Return AgentConnection.TimeoutSeconds
			ElseIf AgentConfigsRow Is Nothing Then
				Return 0
			Else
				Return AgentConfigsRow.TimeoutSeconds
			End If
		End Get
		Set(value As Integer)
			If _AgentConnection IsNot Nothing Then
				If value <> AgentConnection.TimeoutSeconds Then
					AgentConnection.TimeoutSeconds = value
				End If
			ElseIf value <> AgentConfigsRow.TimeoutSeconds Then
				AgentConfigsRow.TimeoutSeconds = value
			End If
			OnPropertyChanged("TimeoutSeconds")
		End Set
	End Property

	''' <summary>
	''' Identifies an endpoint by the integer binding type and resolved port, joined by a vertical
	''' bar, so two configurations with the same binding and the same effective port produce the
	''' same key even when one stores port 0.
	''' </summary>
	Public ReadOnly Property Key As String
		Get
			Return $"{CInt(Me.BindingType)}|{PortResolved}"
		End Get
	End Property

	'
	' AgentConfigs fields

	Public Property Flags As MFTEnums.AgentConfig_Flags
		Get
			Return AgentConfigsRow.Flags
		End Get
		Set(value As MFTEnums.AgentConfig_Flags)
			If value <> AgentConfigsRow.Flags Then
				AgentConfigsRow.Flags = value
				OnPropertyChanged("Flags")
			End If
		End Set
	End Property

	''' <summary>
	''' The And leaves a nonzero value exactly when the AnnounceDiscovery bit is set, and converting
	''' that to Boolean gives True.
	''' </summary>
	Public Property AnnounceDiscovery As Boolean
		Get
			Return AgentConfigsRow.Flags And MFTEnums.AgentConfig_Flags.AnnounceDiscovery
		End Get
		Set(value As Boolean)
			' The read-modify-write of Flags runs under the write lock so two flag setters cannot
			' overwrite each other's bits.
			Using SPIReaderWriterWait.CreateWriteLock(m_ServiceConfig.clsSPIComConfig.s_LockDBAndConfig)
				If value = True Then
					AgentConfigsRow.Flags = AgentConfigsRow.Flags Or MFTEnums.AgentConfig_Flags.AnnounceDiscovery
				Else
					AgentConfigsRow.Flags = AgentConfigsRow.Flags And Not MFTEnums.AgentConfig_Flags.AnnounceDiscovery
				End If
				SPIAdoNet.VerifyRowChanged(Nothing, m_ServiceConfig.clsSPIComConfig.s_DBConfig.AgentConfigs, AgentConfigsRow)
			End Using
			OnPropertyChanged("AnnounceDiscovery")
			' ListDisplay depends on the row, so it is raised as well to refresh list entries.
			OnPropertyChanged("ListDisplay")
		End Set
	End Property
	Public Property UseForConfiguration As Boolean
		Get
			Return AgentConfigsRow.Flags And MFTEnums.AgentConfig_Flags.UseForConfiguration
		End Get
		Set(value As Boolean)
			Using SPIReaderWriterWait.CreateWriteLock(m_ServiceConfig.clsSPIComConfig.s_LockDBAndConfig)
				If value = True Then
					AgentConfigsRow.Flags = AgentConfigsRow.Flags Or MFTEnums.AgentConfig_Flags.UseForConfiguration
				Else
					AgentConfigsRow.Flags = AgentConfigsRow.Flags And Not MFTEnums.AgentConfig_Flags.UseForConfiguration
				End If
				SPIAdoNet.VerifyRowChanged(Nothing, m_ServiceConfig.clsSPIComConfig.s_DBConfig.AgentConfigs, AgentConfigsRow)
			End Using
			OnPropertyChanged("UseForConfiguration")
			OnPropertyChanged("ListDisplay")
		End Set
	End Property
	Public Property OmitAsDefaultConnection As Boolean
		Get
			Return AgentConfigsRow.Flags And MFTEnums.AgentConfig_Flags.OmitAsDefaultConnection
		End Get
		Set(value As Boolean)
			Using SPIReaderWriterWait.CreateWriteLock(m_ServiceConfig.clsSPIComConfig.s_LockDBAndConfig)
				If value = True Then
					AgentConfigsRow.Flags = AgentConfigsRow.Flags Or MFTEnums.AgentConfig_Flags.OmitAsDefaultConnection
				Else
					AgentConfigsRow.Flags = AgentConfigsRow.Flags And Not MFTEnums.AgentConfig_Flags.OmitAsDefaultConnection
				End If
				SPIAdoNet.VerifyRowChanged(Nothing, m_ServiceConfig.clsSPIComConfig.s_DBConfig.AgentConfigs, AgentConfigsRow)
			End Using
			OnPropertyChanged("OmitAsDefaultConnection")
			OnPropertyChanged("ListDisplay")
		End Set
	End Property

	''' <summary>
	''' At most one listen port may be the configuration endpoint: the option stays enabled for the
	''' port that already has it, and for every port only while no other listen port has it set.
	''' </summary>
	Public ReadOnly Property EnableUseForConfiguration As Boolean
		Get
			If UseForConfiguration Then
				Return True
			End If
			' Returns False when the service has no listen port list at all.
			If m_ServiceConfig.ListenPorts Is Nothing Then
				Return False
			End If
			For Each ListenPort In m_ServiceConfig.ListenPorts
				If ListenPort IsNot Me AndAlso ListenPort.UseForConfiguration Then
					Return False
				End If
			Next
			Return True
		End Get
	End Property

	Public ReadOnly Property AlterDate As Date
		Get
			Return AgentConfigsRow.AlterDate
		End Get
	End Property
	''' <summary>
	''' AlterDate is converted with ToLocalTime, so it is treated as UTC.
	''' </summary>
	Public ReadOnly Property AlterDateLocal As Date
		Get
			Return AgentConfigsRow.AlterDate.ToLocalTime
		End Get
	End Property
	Public ReadOnly Property AlterUser As String
		Get
			Return AgentConfigsRow.AlterUser
		End Get
	End Property

	'
	' Service Config fields.

	Public ReadOnly Property IsUdp As Boolean
		Get
			Return AgentConfigsRow.BindingType = MFTEnums.BindingTypes.Udp
		End Get
	End Property
	''' <summary>
	''' Toggle pair with IsWSDualHttp: setting this to False does not clear the binding but switches
	''' it to WSDualHttp.
	''' </summary>
	Public Property IsNetTcp As Boolean
		Get
			Return AgentConfigsRow.BindingType = MFTEnums.BindingTypes.NetTcp
		End Get
		Set(value As Boolean)
			Using SPIReaderWriterWait.CreateWriteLock(m_ServiceConfig.clsSPIComConfig.s_LockDBAndConfig)
				If value Then
					AgentConfigsRow.BindingType = MFTEnums.BindingTypes.NetTcp
				Else
					AgentConfigsRow.BindingType = MFTEnums.BindingTypes.WSDualHttp
				End If
				SPIAdoNet.VerifyRowChanged(Nothing, m_ServiceConfig.clsSPIComConfig.s_DBConfig.AgentConfigs, AgentConfigsRow)
			End Using
			OnPropertyChanged("IsNetTcp")
			OnPropertyChanged("IsWSDualHttp")
			OnPropertyChanged("ListDisplay")
		End Set
	End Property
	''' <summary>
	''' Mirror of IsNetTcp: False switches to NetTcp, and both setters raise both notifications so a
	''' pair of radio buttons stays consistent.
	''' </summary>
	Public Property IsWSDualHttp As Boolean
		Get
			Return AgentConfigsRow.BindingType = MFTEnums.BindingTypes.WSDualHttp
		End Get
		Set(value As Boolean)
			Using SPIReaderWriterWait.CreateWriteLock(m_ServiceConfig.clsSPIComConfig.s_LockDBAndConfig)
				If value Then
					AgentConfigsRow.BindingType = MFTEnums.BindingTypes.WSDualHttp
				Else
					AgentConfigsRow.BindingType = MFTEnums.BindingTypes.NetTcp
				End If
				SPIAdoNet.VerifyRowChanged(Nothing, m_ServiceConfig.clsSPIComConfig.s_DBConfig.AgentConfigs, AgentConfigsRow)
			End Using
			OnPropertyChanged("IsNetTcp")
			OnPropertyChanged("IsWSDualHttp")
			OnPropertyChanged("ListDisplay")
		End Set
	End Property

	Public Property BindingType As MFTEnums.BindingTypes
		Get
			Return AgentConfigsRow.BindingType
		End Get
		Set(value As MFTEnums.BindingTypes)
			If value <> AgentConfigsRow.BindingType Then
				AgentConfigsRow.BindingType = value
				OnPropertyChanged("BindingType")
				OnPropertyChanged("ListDisplay")
			End If
		End Set
	End Property

	''' <summary>
	''' Groups the binding types by transport for display; any type not listed, including Udp,
	''' returns the not-set text.
	''' </summary>
	Public ReadOnly Property BindingTypeShortName As String
		Get
			Select Case BindingType
				Case MFTEnums.BindingTypes.NetTcp, MFTEnums.BindingTypes.NetTcpStreaming, MFTEnums.BindingTypes.NetTcpSecure : Return "TCP"
				Case MFTEnums.BindingTypes.HttpNoEncrypt, MFTEnums.BindingTypes.HttpEncrypt, MFTEnums.BindingTypes.WSDualHttp, MFTEnums.BindingTypes.BasicHttp, MFTEnums.BindingTypes.WSHttp, MFTEnums.BindingTypes.WebHttp : Return "HTTP"
				Case MFTEnums.BindingTypes.HttpsNoEncrypt, MFTEnums.BindingTypes.HttpsEncrypt : Return "HTTPS"
				Case MFTEnums.BindingTypes.NamedPipe : Return "Named Pipes"
				Case MFTEnums.BindingTypes.MSMQ : Return "MSMQ"
				Case Else : Return "Binding Type Not Set"
			End Select
		End Get
	End Property

	''' <summary>
	''' For the local computer a stored name is used only with NetTcp or WSDualHttp and only when
	''' not empty; every other case on the local computer reports the local computer name.
	''' </summary>
	Public Property AccessName As String
		Get
			If m_ServiceConfig.ComputerNameUpper = MachineName.LocalMachine.ComputerNameUpper Then
				If Len(AgentConfigsRow.AccessName) > 0 Then
					If BindingType = MFTEnums.BindingTypes.NetTcp OrElse BindingType = MFTEnums.BindingTypes.WSDualHttp Then
						Return AgentConfigsRow.AccessName
					End If
				End If
				Return MachineName.LocalMachine.ComputerName
			ElseIf _AgentConnection IsNot Nothing Then
				Return AgentConnection.AccessName
			End If
			If Len(AgentConfigsRow.AccessName) = 0 Then
				Return MachineName.LocalMachine.ComputerName
			Else
				Return AgentConfigsRow.AccessName
			End If
		End Get
		Set(value As String)
			' The value is written to the connection row when one is attached and to the
			' configuration row otherwise, matching where the getter reads remote names.
			If _AgentConnection IsNot Nothing Then
				If value <> AgentConnection.AccessName Then
					AgentConnection.AccessName = value
				End If
			ElseIf value <> AgentConfigsRow.AccessName Then
				AgentConfigsRow.AccessName = value
			End If
			OnPropertyChanged("AccessName")
			OnPropertyChanged("ListDisplay")
		End Set
	End Property

	Public Property Port As Integer
		Get
			Return AgentConfigsRow.PortNumber
		End Get
		Set(value As Integer)
			' A port of 0 set here is replaced by the service's default TCP port, so this setter
			' never stores 0 whatever the binding.
			If value = 0 Then value = m_ServiceConfig.clsSPIComConfig.DefaultTCPPort
			If value <> AgentConfigsRow.PortNumber Then
				AgentConfigsRow.PortNumber = value
				OnPropertyChanged("Port")
				OnPropertyChanged("PortResolved")
				OnPropertyChanged("ListDisplay")
			End If
		End Set
	End Property
	''' <summary>
	''' Covers rows loaded with port 0: only an exact NetTcp binding gets the default TCP port, and
	''' every other binding, including the other TCP variants, falls back to 80.
	''' </summary>
	Public ReadOnly Property PortResolved As Integer
		Get
			Dim ResolvedPort = Me.Port
			If ResolvedPort = 0 Then
				If IsNetTcp Then
					ResolvedPort = m_ServiceConfig.clsSPIComConfig.DefaultTCPPort
				Else
					ResolvedPort = 80
				End If
			End If
			Return ResolvedPort
		End Get
	End Property

	Public Property EncryptionType As MFTEnums.EncryptionTypes
		Get
			Return AgentConfigsRow.EncryptionType
		End Get
		Set(value As MFTEnums.EncryptionTypes)
			If value <> AgentConfigsRow.EncryptionType Then
				AgentConfigsRow.EncryptionType = value
				OnPropertyChanged("EncryptionType")
				OnPropertyChanged("EncryptionTypeResolved")
				OnPropertyChanged("ListDisplay")
			End If
		End Set
	End Property
	''' <summary>
	''' A null or None product on the row defers to the service-level ProductId, so the getter never
	''' returns None from the row alone.
	''' </summary>
	Public Property ProductId As SPIBase.ProductIds
		Get
			If AgentConfigsRow.IsProductIdNull OrElse AgentConfigsRow.ProductId = SPIBase.ProductIds.None Then
				Return m_ServiceConfig.clsSPIComConfig.ProductId
			End If
			Return AgentConfigsRow.ProductId
		End Get
		Set(value As SPIBase.ProductIds)
			If value <> AgentConfigsRow.ProductId Then
				AgentConfigsRow.ProductId = value
				OnPropertyChanged("ProductId")
				OnPropertyChanged("ListDisplay")
			End If
		End Set
	End Property

	''' <summary>
	''' PlainText is reported as DefaultEncryptionType, so consumers of the resolved value get
	''' WindowsDefaults in place of PlainText.
	''' </summary>
	Public ReadOnly Property EncryptionTypeResolved As MFTEnums.EncryptionTypes
		Get
			If EncryptionType = MFTEnums.EncryptionTypes.PlainText Then Return DefaultEncryptionType
			Return EncryptionType
		End Get
	End Property

	''' <summary>
	''' Builds the base endpoint address for the binding from a host name or IP literal, defaulting
	''' to the local computer name in upper case; a binding type not listed below leaves the result
	''' as Nothing.
	''' </summary>
	Private Function BaseUri(Optional ByVal BaseAddr As String = "") As Uri
		Dim Uri As Uri = Nothing
		If Len(BaseAddr) = 0 Then BaseAddr = MachineName.LocalMachine.ComputerNameUpper

		Select Case BindingType
			Case MFTEnums.BindingTypes.NetTcp, MFTEnums.BindingTypes.NetTcpStreaming, MFTEnums.BindingTypes.NetTcpSecure
				Uri = New Uri($"net.tcp://{BaseAddr}:{PortResolved}")
			Case MFTEnums.BindingTypes.HttpNoEncrypt, MFTEnums.BindingTypes.HttpEncrypt, MFTEnums.BindingTypes.WSDualHttp, MFTEnums.BindingTypes.BasicHttp, MFTEnums.BindingTypes.WSHttp, MFTEnums.BindingTypes.WebHttp
				Uri = New Uri($"http://{BaseAddr}:{PortResolved}")
			Case MFTEnums.BindingTypes.HttpsNoEncrypt, MFTEnums.BindingTypes.HttpsEncrypt
				Uri = New Uri($"https://{BaseAddr}:{PortResolved}")
			' Named pipes ignore BaseAddr and the port and always address the local computer.
			Case MFTEnums.BindingTypes.NamedPipe
				Uri = New Uri($"net.pipe://{MachineName.LocalMachine.ComputerName}")
			' MSMQ addresses carry no port.
			Case MFTEnums.BindingTypes.MSMQ
				Uri = New Uri($"net.msmq://{BaseAddr}")
			Case MFTEnums.BindingTypes.Udp
				Uri = New Uri($"soap.udp://{BaseAddr}:{PortResolved}")
		End Select
		Return Uri
	End Function
	''' <summary>
	''' Include all adapters in the *allowed adapter list.  This is the same as *m_UseAllAdapters = True or *m_ConnectionConfig matches multiple adapters.
	''' </summary>
	Public Function BaseAddrList() As List(Of Uri)
		' Produces one base address per usable adapter, or a single host-name address when every
		' adapter is used or the binding is a named pipe.
		Dim Uris = New List(Of Uri)
		If m_ServiceConfig.clsSPIComConfig.UseAllAdapters OrElse BindingType = MFTEnums.BindingTypes.NamedPipe Then
			Uris.Add(BaseUri())
		Else
			Dim allNetworkAdapters = NetworkInterface.GetAllNetworkInterfaces
			Dim listenAdapterList = m_ServiceConfig.clsSPIComConfig.ListenAdapterList
			Dim Done As New HashSet(Of String)
			For Each dbAdapter In listenAdapterList
				' Adapters listed in the configuration but not present on the machine are skipped,
				' and the Done set stops an adapter listed twice from producing two addresses.
				Dim NetAdapter = (From i As NetworkInterface In allNetworkAdapters Where i.Id = dbAdapter.AdapterId Select i).FirstOrDefault
				If NetAdapter IsNot Nothing AndAlso Not Done.Contains(NetAdapter.Id) Then
					Done.Add(NetAdapter.Id)
					Dim msgb As New StringBuilder(4096)
					msgb.AppendFormat("BaseAddrList AdapterId={0}", dbAdapter.AdapterId)
					Dim UnicastList = NetAdapter.GetIPProperties.UnicastAddresses
					Dim v4IpAddress As String = ""
					Dim IpAddress As String = ""
					For Each ipInfo In UnicastList
						Dim ipv = ipInfo.Address.ToString
						' An IPv6 literal is wrapped in brackets because a URI host that contains
						' colons must be bracketed, otherwise the following :port could not be
						' parsed.
						If ipv.Contains(":") Then
							ipv = $"[{ipv}]"
						Else
							v4IpAddress = ipv
						End If
						msgb.Append(Environment.NewLine)
						msgb.AppendFormat("IP Address={0}", ipv)
						' IpAddress ends up as the last address of any family, and v4IpAddress as
						' the last IPv4 address seen.
						IpAddress = ipv
					Next
					If Len(IpAddress) > 0 Then
						If Len(v4IpAddress) > 0 Then
							IpAddress = v4IpAddress
						End If
						Uris.Add(BaseUri(IpAddress))
						msgb.Append(Environment.NewLine)
						msgb.AppendFormat("Returning IP Address={0}", IpAddress)
					End If
					If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg(msgb.ToString, True, True)
				End If
			Next
		End If
		Return Uris
	End Function

	''' <summary>
	''' Uses the connection's own send address when it parses; otherwise it falls back to the first
	''' send address of the local computer's NetTcp service configuration, found or created for this
	''' lookup.
	''' </summary>
	Public ReadOnly Property SendIPAddress As IPAddress
		Get
			Dim Addr As IPAddress = Nothing
			If _AgentConnection IsNot Nothing Then
				If Len(AgentConnection.SendIPAddress) > 0 Then
					IPAddress.TryParse(AgentConnection.SendIPAddress, Addr)
				End If
			End If
			' TryParse leaves Addr as Nothing on failure, which is what triggers the fallback; if
			' the fallback also fails or has no addresses, Nothing is returned.
			If Addr Is Nothing Then
				Dim addresses = m_ServiceConfig.clsSPIComConfig.FindOrCreateServiceConfig(MachineName.LocalMachine.ComputerName, "", MFTEnums.AgentConfig_Flags.ListenPort, MFTEnums.BindingTypes.NetTcp, MFTEnums.EncryptionTypes.PlainText, 0, MFTEnums.Server_ServiceConfigsFlags.None).SendIPAddresses
				If addresses.Count > 0 Then
					IPAddress.TryParse(addresses(0), Addr)
				End If
			End If
			Return Addr
		End Get
	End Property

	Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
	Private Sub OnPropertyChanged(name As String)
		RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(name))
	End Sub

	''' <summary>
	''' Order matters: m_ServiceConfig is assigned first because the row setters take its lock, and
	''' the configuration row is set before ToString is logged because ToString reads it.
	''' </summary>
	Friend Sub New(ServiceConfig As ServiceConfig, AgentConfigRow As DBAgentConfig.AgentConfigsRow, Optional AgentConnection As DBAgentConfig.AgentConnectionsRow = Nothing)
		m_ServiceConfig = ServiceConfig
		Me.AgentConfigsRow = AgentConfigRow
		Me.AgentConnection = AgentConnection
		' An empty access name is filled with the service's computer name by writing into the data
		' row itself.
		If Len(AgentConfigRow.AccessName) = 0 Then
			AgentConfigRow.AccessName = ServiceConfig.ComputerName
		End If
		' The getter may reload the connection row here, so the fill-in applies to whichever row
		' ends up attached.
		If Me.AgentConnection IsNot Nothing Then
			If Len(Me.AgentConnection.AccessName) = 0 Then
				Me.AgentConnection.AccessName = ServiceConfig.ComputerName
			End If
		End If
		If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg("New: " & ToString, True, True)
	End Sub

	'
	' Set a new row reference and reset LastAgentConfigRow for the updates
	Friend Sub UpdateRecordReferences(AgentConfigRow As DBAgentConfig.AgentConfigsRow, AgentConnection As DBAgentConfig.AgentConnectionsRow)
		' Assigning the new rows refreshes the snapshot and the remembered ConnectionId first; the
		' two loads then replace either row if the one passed in is missing, deleted or detached.
		Me.AgentConfigsRow = AgentConfigRow
		Me.AgentConnection = AgentConnection
		LoadAgentConfigsRow()
		LoadAgentConnection()
		If Len(AgentConfigRow.AccessName) = 0 Then
			AgentConfigRow.AccessName = m_ServiceConfig.ComputerName
		End If
	End Sub

	''' <summary>
	''' Diagnostic text used in log messages; the connection details are shown when a connection is
	''' attached, otherwise the configuration row details.
	''' </summary>
	Public Overrides Function ToString() As String

		Dim BaseAddr As String
		' BaseUri can throw for a host that does not form a valid URI, and ToString on its Nothing
		' result throws, so either case falls back to a placeholder message.
		Try
			BaseAddr = BaseUri().ToString
		Catch ex As Exception
			BaseAddr = SPI_Msg(5739) '<Hostname not yet known>
		End Try

		Dim text = $"ConnectionConfig BindingType={BindingType.ToString}, AccessName={AccessName}, Port={Port}, PortResolved={PortResolved}{Environment.NewLine}" _
								& $"    EncryptionType={EncryptionType.ToString}, BaseURI={BaseAddr}, AgentConfigId={If(AgentConfigsRow Is Nothing, "(Nothing)", AgentConfigsRow.AgentConfigId.ToString)}"
		If _AgentConnection IsNot Nothing Then
			With _AgentConnection
				text &= $"{Environment.NewLine}AgentConnection ConnectionId={ .ConnectionId}, RouteAgentConfigId={ .RouteAgentConfigId.ToString}, SourceServiceConfigId={ .SourceServiceConfigId.ToString}{Environment.NewLine}" _
						& $"    DestServiceConfigId={ .DestServiceConfigId}, RouteServiceConfigId={ .RouteServiceConfigId}, LimitMbps={LimitMbps:n1}, LimitPercent={LimitPercent:n0}, TimeoutSeconds={TimeoutSeconds:n0}, AlterDate={ .AlterDate}{Environment.NewLine}" _
						& $"    BestBytesPerMS={ .BestBytesPerMS:n0}, Compression={ .Compression}, Latency={ .Latency:n2}, PerformanceTestDate={ .PerformanceTestDate}, Priority={ .Priority:n0}"
			End With
		ElseIf Me.AgentConfigsRow IsNot Nothing Then
			With Me.AgentConfigsRow
				text &= $"{Environment.NewLine}AgentConfig AgentConfigId={ .AgentConfigId.ToString}, ServiceConfigId={ .ServiceConfigId.ToString}{Environment.NewLine}" _
						& $"    LimitMbps={LimitMbps:n1}, LimitPercent={LimitPercent:n0}, TimeoutSeconds={TimeoutSeconds:n0}, Flags={CType(.Flags, MFTEnums.AgentConfig_Flags).ToString}, AlterDate={ .AlterDate}, AlterUser={ .AlterUser}"
			End With
		End If
		Return text
	End Function

	''' <summary>
	''' The one-line entry shown in lists, for example "server1, TCP Port=8000 TLS " with a trailing
	''' space; the property setters raise its notification when any part of it changes.
	''' </summary>
	Public ReadOnly Property ListDisplay As String
		Get
			If Len(AccessName) = 0 Then
				Return SPI_Msg(4859)	'<Access Name not set>
			ElseIf BindingType = MFTEnums.BindingTypes.NamedPipe Then
				'Named pipes only allow access to services on the current machine.
				Return String.Format(SPI_Msg(4860), AccessName, BindingTypeShortName)
			End If
			' The entry is built from AccessName, BindingTypeShortName, PortResolved and
			' EncryptionShortName, so it reflects the resolved port and the short encryption label
			' rather than stored values.
			Dim EncName = EncryptionShortName(EncryptionType)
			Return $"{AccessName}, {BindingTypeShortName} Port={PortResolved} {EncName} "
		End Get
	End Property

	''' <summary>
	''' Refreshes every bound view at once, for example after the underlying rows were replaced;
	''' nothing is raised when the configuration row is missing or deleted.
	''' </summary>
	Public Sub AllPropertiesChanged()
		If AgentConfigsRow IsNot Nothing AndAlso AgentConfigsRow.RowState <> DataRowState.Deleted Then
			OnPropertyChanged("ListDisplay")
			OnPropertyChanged("Flags")
			OnPropertyChanged("AnnounceDiscovery")
			OnPropertyChanged("IsNetTcp")
			OnPropertyChanged("IsWSDualHttp")
			OnPropertyChanged("BindingType")
			OnPropertyChanged("AccessName")
			OnPropertyChanged("Port")
			OnPropertyChanged("EncryptionType")
			' TimeoutSeconds, Priority and the other connection measurements are not in this list,
			' so views bound to them are not refreshed by this call.
			OnPropertyChanged("LimitMbps")
			OnPropertyChanged("LimitPercent")
			OnPropertyChanged("ThrottleVisibility")
			OnPropertyChanged("PortDescription")
			OnPropertyChanged("UseForConfiguration")
		End If
	End Sub

End Class
