' Builds and caches the list of this machine's network adapters, each backed by a row in the
' shared configuration dataset, and derives from it the adapters a listener should use; it also
' tunes the WCF binding elements of Net bindings. AllAdapters enumerates the operating system's
' interfaces once, creating rows as needed, and UseAllAdapters and ListenAdapterList both call it
' first so that their cached state exists. The adapter cache, the listen list and the dataset are
' all guarded by the shared lock s_LockDBAndConfig. UpdateBinding is independent of the adapter
' code: it changes reliable-session and TCP settings in place and logs the result.
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Data.SqlTypes
Imports System.ServiceModel.Channels
Imports System.ServiceModel.Description
Imports System.Text

Imports SPIDBLib.SPIDelimited
Imports SPIStdBaseLib.SPIGenFormatArgs
Imports SPIStdEnumLib.MFTEnums
Imports SPIStdBaseLib.SPIBase
Imports System.Net.NetworkInformation

Imports SPIDBLib.SPIAdoNet

Imports SPIStdBaseLib
Imports SPIStdBaseWLib

Partial Public Class SPIComConfig
    Implements IDisposable

#Region "    Network Adapters"

    ''' <summary>
    ''' Built on the first Get and then returned as is, so interfaces added to the machine later do
    ''' not appear until a new instance is made.
    ''' </summary>
    Public ReadOnly Property AllAdapters() As ObservableCollection(Of NetAdapterConfig)
        Get
            Using SPIReaderWriterWait.CreateReadLock(s_LockDBAndConfig)
                ' Fast path: most calls find the cache under a shared read lock and never take the
                ' write lock.
                If _AllAdapters IsNot Nothing Then Return _AllAdapters
            End Using
            Using SPIReaderWriterWait.CreateWriteLock(s_LockDBAndConfig)
                ' Checked again under the write lock because another thread may have built the
                ' list between releasing the read lock and getting the write lock.
                If _AllAdapters Is Nothing Then
                    Dim anySelected As Boolean = False
                    _AllAdapters = New ObservableCollection(Of NetAdapterConfig)
                    ' New rows take this service config's id; if it comes back Nothing the
                    ' collection stays empty but is still cached, so the build is not tried again.
                    Dim sc As ServiceConfig = FindOrCreateServiceConfig(MachineName.LocalMachine.ComputerName, "", AgentConfig_Flags.FilterItem, BindingTypes.Net, EncryptionTypes.None, 0I, Server_ServiceConfigsFlags.None)
                    If sc IsNot Nothing Then
                        Dim sl As New SortedList(Of String, NetAdapterConfig)(16I)
                        Dim adapterTypesAdded As New HashSet(Of System.Net.NetworkInformation.NetworkInterfaceType)
                        For Each n As System.Net.NetworkInformation.NetworkInterface In System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces
                            ' Loopback and Tunnel interfaces match empty cases and are skipped;
                            ' every other type falls to Case Else.
                            Select Case n.NetworkInterfaceType
                                Case System.Net.NetworkInformation.NetworkInterfaceType.Loopback
                                Case System.Net.NetworkInformation.NetworkInterfaceType.Tunnel
                                Case Else
                                    ' One filter row per interface type, created for the first
                                    ' interface of that type; later interfaces of the same type
                                    ' only get their own row below.
                                    If adapterTypesAdded.Contains(n.NetworkInterfaceType) = False Then
                                        adapterTypesAdded.Add(n.NetworkInterfaceType)
                                        Dim adaptertype As String = SPI_Msg(6963) & n.NetworkInterfaceType.ToString
                                        ' The type row's AdapterId is a message text followed by
                                        ' the enum name, so it cannot clash with an interface id
                                        ' and is found again on later runs.
                                        Dim fdr = From a In s_DBConfig.NetAdapters Where a.AdapterId = adaptertype Select a
                                        Dim dbr As DBAgentConfig.NetAdaptersRow = fdr.FirstOrDefault
                                        If dbr Is Nothing Then
                                            dbr = s_DBConfig.NetAdapters.NewNetAdaptersRow
                                            dbr.AdapterId = adaptertype
                                            dbr.AlterDate = Date.UtcNow
                                            dbr.Description = adaptertype
                                            dbr.Flags = NetAdapterConfig.NetAdapter_Flags.FilterItem
                                            dbr.NetworkInterfaceType = CInt(n.NetworkInterfaceType)
                                            dbr.ServiceConfigId = sc.ServiceConfigId
                                            s_DBConfig.NetAdapters.AddNetAdaptersRow(dbr)
                                        End If
                                        Dim au As New NetAdapterConfig(dbr, Me)
                                        ' anySelected becomes True as soon as any adapter, type
                                        ' row or interface, has a value in IsSelected.
                                        anySelected = anySelected Or au.IsSelected.HasValue
                                        ' The key is prefixed with a space; SortedList.Add throws
                                        ' on a repeated key.
                                        sl.Add(" " & adaptertype, au)
                                    End If
                                    ' Add this network interface
                                    Dim fd = From a In s_DBConfig.NetAdapters Where a.AdapterId = n.Id Select a
                                    Dim db As DBAgentConfig.NetAdaptersRow = fd.FirstOrDefault
                                    If db Is Nothing Then
                                        db = s_DBConfig.NetAdapters.NewNetAdaptersRow
                                        db.AdapterId = n.Id
                                        db.AlterDate = Date.UtcNow
                                        db.Description = n.Name & " " & n.Description
                                        db.Flags = 0I
                                        db.NetworkInterfaceType = CInt(n.NetworkInterfaceType)
                                        db.ServiceConfigId = sc.ServiceConfigId
                                        s_DBConfig.NetAdapters.AddNetAdaptersRow(db)
                                    End If

                                    Dim au2 As New NetAdapterConfig(db, Me)
                                    anySelected = anySelected Or au2.IsSelected.HasValue
                                    ' Interfaces are keyed by description, so two interfaces with
                                    ' the same name and description would make Add throw and the
                                    ' build fail.
                                    sl.Add(au2.Description, au2)

                            End Select
                        Next n

                        ' Copying from the SortedList puts the adapters into the collection in key
                        ' order, not in the order the operating system reported them.
                        For Each ad In sl.Values
                            _AllAdapters.Add(ad)
                        Next ad
                    End If
                    ' Marks the rows just added as Unchanged, so newly discovered adapters do not
                    ' make AnyChangesPending report True.
                    s_DBConfig.NetAdapters.AcceptChanges()
                    ' With no selection on any adapter, all adapters are used.
                    _UseAllAdapters = Not anySelected
                End If
                Return _AllAdapters
            End Using
        End Get
    End Property

    Public ReadOnly Property UseAllAdapters() As Boolean
        Get
            ' The value is read only for its side effect: _UseAllAdapters is set only while
            ' AllAdapters builds the list.
            Dim a As ObservableCollection(Of NetAdapterConfig) = Me.AllAdapters
            Return _UseAllAdapters
        End Get
    End Property

    ''' <summary>
    ''' Returns at the first adapter whose row still counts as changed; an empty list gives False.
    ''' </summary>
    Public ReadOnly Property AnyChangesPending() As Boolean
        Get
            Dim AnyChanges As Boolean = False
            For Each au As NetAdapterConfig In AllAdapters
                ' The row state is read first without the lock, so the locked check below runs
                ' only for rows that already look changed.
                If au.m_NetAdapterRow.RowState <> DataRowState.Unchanged Then
                    Using SPIReaderWriterWait.CreateReadLock(s_LockDBAndConfig)
                        VerifyRowChanged(cSPI, s_DBConfig.NetAdapters, au.m_NetAdapterRow)
                    End Using
                    ' The state is read again after VerifyRowChanged, and only a row still not
                    ' Unchanged counts as a pending change.
                    If au.m_NetAdapterRow.RowState <> DataRowState.Unchanged Then
                        AnyChanges = True
                        Exit For
                    End If
                End If
            Next au
            Return AnyChanges
        End Get
    End Property
    ''' <summary>
    ''' Return a list of the Network Adapters that should be listened on. The normal adpapter, not filtered or do not selects.
    ''' </summary>
    Public ReadOnly Property ListenAdapterList() As List(Of NetAdapterConfig)
        Get
            ' The list is built once and cached. Later flag or selection changes are not
            ' reflected here, but the log below is written on every Get. The lock, as in
            ' AllAdapters, keeps a second thread from reading the list while it is built.
            Using SPIReaderWriterWait.CreateWriteLock(s_LockDBAndConfig)
                ' Built in two passes over the same adapters, with the write lock held throughout.
                If _ListenAdapterList Is Nothing Then
                    Dim AllAdp As ObservableCollection(Of NetAdapterConfig) = Me.AllAdapters
                    _ListenAdapterList = New List(Of NetAdapterConfig)
                    For Each au In AllAdp
                        ' First pass: a type row that is FilterItem but not DoNotSelect adds every
                        ' plain interface of its type, whatever their own selection.
                        If (au.Flags And NetAdapterConfig.NetAdapter_Flags.FilterItem) <> 0 AndAlso
                                            (au.Flags And NetAdapterConfig.NetAdapter_Flags.DoNotSelect) = 0 Then
                            For Each au2 In AllAdp
                                If au2.NetworkInterfaceType = au.NetworkInterfaceType AndAlso
                                                    (au2.Flags And (NetAdapterConfig.NetAdapter_Flags.FilterItem Or NetAdapterConfig.NetAdapter_Flags.DoNotSelect)) = Nothing Then
                                    _ListenAdapterList.Add(au2)
                                End If
                            Next au2
                        End If
                    Next au
                    ' Second pass: each plain interface is added unless it has no IsSelected value
                    ' and its type row is both FilterItem and DoNotSelect.
                    For Each au In AllAdp
                        If (au.Flags And (NetAdapterConfig.NetAdapter_Flags.FilterItem Or NetAdapterConfig.NetAdapter_Flags.DoNotSelect)) = Nothing Then
                            Dim AnyFiltered As Boolean = False
                            ' Example: an Ethernet interface with IsSelected empty and an Ethernet
                            ' type row flagged FilterItem plus DoNotSelect is left out; the same
                            ' interface with a value in IsSelected is added.
                            If Not au.IsSelected.HasValue Then
                                For Each au2 In AllAdp
                                    If au2.NetworkInterfaceType = au.NetworkInterfaceType AndAlso
                                                    (au2.Flags And NetAdapterConfig.NetAdapter_Flags.FilterItem) <> 0 AndAlso
                                                    (au2.Flags And NetAdapterConfig.NetAdapter_Flags.DoNotSelect) <> 0 Then
                                        AnyFiltered = True
                                        Exit For
                                    End If
                                Next au2
                            End If
                            ' Contains keeps an interface already added by the first pass from
                            ' appearing twice.
                            If AnyFiltered = False AndAlso _ListenAdapterList.Contains(au) = False Then
                                _ListenAdapterList.Add(au)
                            End If
                        End If
                    Next au
                End If
                If cSPI.cSPILog.LogIsActive Then
                    ' One line per listen adapter, from each adapter's ToString.
                    Dim msg As New StringBuilder(8000)
                    msg.AppendLine("ListenAdapterList: ")
                    For Each a As NetAdapterConfig In _ListenAdapterList
                        msg.AppendLine(a.ToString)
                    Next
                    cSPI.cSPILog.InsertMsg(msg.ToString, True, True)
                    msg = Nothing
                End If
                Return _ListenAdapterList
            End Using
        End Get
    End Property

#End Region

#Region "    UpdateBinding"

    Public Sub UpdateBinding(ByVal CustomBinding As CustomBinding, ByVal BindingType As BindingTypes, ByVal FullEndpointName As String)
        Dim iEnter As Integer
        Try
            iEnter = cSPI.SPIEnter("SPIComConfig.UpdateBinding", EnterExitTraceLevels.Normal)

            ' Any other binding type leaves the binding untouched.
            If BindingType = BindingTypes.Net Then

                ' Find returns Nothing when the binding has no reliable session element, and that
                ' part is then skipped.
                Dim rs As ReliableSessionBindingElement = CustomBinding.Elements.Find(Of ReliableSessionBindingElement)
                If rs IsNot Nothing Then
                    With rs
                        ' Acknowledgements are sent every 5 seconds; at most 50 channels may wait
                        ' to be accepted and 20 messages may be in the transfer window.
                        .AcknowledgementInterval = TimeSpan.FromSeconds(5)
                        .FlowControlEnabled = True
                        .MaxPendingChannels = 50I
                        .MaxTransferWindowSize = 20I
                        If cSPI.cSPILog.LogIsActive Then
                            Dim sb As New StringBuilder(4096I)
                            sb.Append("ReliableSessionBindingElement ")
                            ' Logging reads the values back from the element, so the log shows the
                            ' settings now in force, including those not set here.
                            sb.AppendFormat("AcknowledgementInterval={0}", .AcknowledgementInterval)
                            sb.AppendFormat(", FlowControlEnabled={0}", .FlowControlEnabled)
                            sb.AppendFormat(", InactivityTimeout={0}", .InactivityTimeout)
                            sb.Append(Environment.NewLine)
                            sb.Append("    ")
                            sb.AppendFormat("Ordered={0}", .Ordered)
                            sb.AppendFormat(", MaxPendingChannels={0:n0}", .MaxPendingChannels)
                            sb.AppendFormat(", MaxRetryCount={0:n0}", .MaxRetryCount)
                            sb.AppendFormat(", MaxTransferWindowSize={0:n0}", .MaxTransferWindowSize)
                            sb.AppendFormat(", ReliableMessagingVersion={0}", .ReliableMessagingVersion.ToString)
                            cSPI.cSPILog.InsertMsg(sb.ToString, True, True)
                        End If
                    End With
                End If

                ' Unlike the reliable session element, no Nothing check follows: without a TCP
                ' element the first assignment throws, and the Catch attaches the error and
                ' rethrows it.
                Dim tcp As TcpTransportBindingElement = CustomBinding.Elements.Find(Of TcpTransportBindingElement)
                With tcp
                    ' 64 times 1024 gives a buffer of 65,536 bytes per connection.
                    .ConnectionBufferSize = 64I * 1024
                    ' Using the full endpoint name as the group name gives each endpoint a
                    ' connection pool of its own.
                    .ConnectionPoolSettings.GroupName = FullEndpointName
                    .ConnectionPoolSettings.IdleTimeout = TimeSpan.FromMinutes(15I)
                    ' Lease and idle timeouts are both 15 minutes, since the lease copies the idle
                    ' value just set.
                    .ConnectionPoolSettings.LeaseTimeout = .ConnectionPoolSettings.IdleTimeout
                    ' Up to 50 accepts may be pending on the listener at once.
                    .MaxPendingAccepts = 50I
                    If cSPI.cSPILog.LogIsActive Then
                        Dim sb As New StringBuilder(4096I)
                        sb.AppendFormat("TcpTransportBindingElement ChannelInitializationTimeout={0}", .ChannelInitializationTimeout)
                        ' The n0 format prints integers with group separators and no decimals, for
                        ' example 65,536.
                        sb.AppendFormat(", ConnectionBufferSize={0:n0}", .ConnectionBufferSize)
                        sb.AppendFormat(", ListenBacklog={0:n0}", .ListenBacklog)
                        sb.AppendFormat(", ManualAddressing={0}", .ManualAddressing)
                        sb.Append(Environment.NewLine)
                        sb.Append("    ")
                        sb.AppendFormat("MaxBufferPoolSize={0:n0}", .MaxBufferPoolSize)
                        sb.AppendFormat(", MaxBufferSize={0:n0}", .MaxBufferSize)
                        sb.AppendFormat(", MaxOutputDelay={0}", .MaxOutputDelay)
                        sb.AppendFormat(", MaxPendingAccepts={0:n0}", .MaxPendingAccepts)
                        sb.AppendFormat(", MaxPendingConnections={0:n0}", .MaxPendingConnections)
                        sb.Append(Environment.NewLine)
                        sb.Append("    ")
                        sb.AppendFormat("MaxReceivedMessageSize={0:n0}", .MaxReceivedMessageSize)
                        sb.AppendFormat(", PortSharingEnabled={0}", .PortSharingEnabled)
                        sb.AppendFormat(", Scheme={0}", .Scheme)
                        sb.AppendFormat(", TeredoEnabled={0}", .TeredoEnabled)
                        sb.AppendFormat(", TransferMode={0}", .TransferMode)
                        sb.Append(Environment.NewLine)
                        sb.Append("    ")
                        ' Read through a helper so that only this line depends on the
                        ' ExtendedProtectionPolicy property.
                        sb.AppendFormat("ExtendedProtectionPolicy={0}", If(ExtendedProtectionPresent(tcp), "Present", "Nothing"))
                        sb.AppendFormat(", HostNameComparisonMode={0}", .HostNameComparisonMode)
                        If .ConnectionPoolSettings IsNot Nothing Then
                            sb.Append(Environment.NewLine)
                            sb.Append("    ConnectionPoolSettings ")
                            sb.AppendFormat("GroupName={0}", .ConnectionPoolSettings.GroupName)
                            sb.AppendFormat(", IdleTimeout={0}", .ConnectionPoolSettings.IdleTimeout)
                            sb.AppendFormat(", LeaseTimeout={0}", .ConnectionPoolSettings.LeaseTimeout)
                            sb.AppendFormat(", MaxOutboundConnectionsPerEndpoint={0:n0}", .ConnectionPoolSettings.MaxOutboundConnectionsPerEndpoint)
                        End If
                        cSPI.cSPILog.InsertMsg(sb.ToString, True, True)
                    End If
                End With

            End If

        Catch ex As Exception
            ' The exception is passed to SPI_AssertErrAttach and then rethrown unchanged to the
            ' caller.
            SPI_AssertErrAttach(ex, "", "")
            Throw
        Finally
            ' The value from SPIEnter is handed back here on every path, including a
            ' rethrown exception.
            cSPI.SPIExit(iEnter)
        End Try

    End Sub

    ''' <summary>
    ''' Whether the TCP element has an extended protection policy, for UpdateBinding's log. In a method
    ''' of its own because Mono's TcpTransportBindingElement lacks the property: there only this
    ''' call fails (while the log is active), not the whole of UpdateBinding.
    ''' </summary>
    Private Shared Function ExtendedProtectionPresent(ByVal Tcp As TcpTransportBindingElement) As Boolean
        ' True when a policy object is set on the element; its contents are not examined.
        Return Tcp.ExtendedProtectionPolicy IsNot Nothing
    End Function

#End Region

#Region " IDisposable Support "

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' The disposing branch is empty, so neither path releases anything; the method only
        ' records that disposal happened.
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        ' Set on every call, so later calls see it already True and skip the check's body.
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        ' Tells the runtime that this instance needs no finalizer call, since Dispose has already
        ' run.
        GC.SuppressFinalize(Me)
    End Sub

#End Region


End Class
