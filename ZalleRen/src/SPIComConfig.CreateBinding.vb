' Builds a WCF binding of the requested kind and tunes its size limits, reader quotas, timeouts,
' reliable session and security. CreateBinding first normalizes its inputs (message size,
' encryption option and timeout). It then maps the encryption option to a SecurityAlgorithmSuite
' or to Nothing, and configures exactly one binding in a Select Case branch. Each call requires
' SPI common to be initialized and otherwise runs between SPIEnter and SPIExit on
' SPIBaseSource.cSPI, with errors attached to the SPI error record before being rethrown. Two
' private helpers keep NetTcpContextBinding and the extended protection property out of
' CreateBinding's own body. The UDP branch reaches its binding only through reflection.
Imports System.ServiceModel
Imports System.ServiceModel.Channels
Imports System.ServiceModel.Description
Imports System.ServiceModel.Security
Imports System.Text
Imports System.Reflection
Imports SPIStdBaseLib.SPIBase
Imports SPIStdEnumLib
Imports SPIStdEnumLib.MFTEnums
Imports System.Net.Security

Partial Public Class SPIComConfig
    Implements IDisposable

    ''' <summary>
    ''' Returns a configured binding, or Nothing for a binding type no branch handles. A zero
    ''' MaxMessageSize, a zero TimeoutSeconds and EncryptionTypes.None all mean "use the default".
    ''' The values actually used are the ones written to the final log, not necessarily the
    ''' arguments.
    ''' </summary>
    Public Function CreateBinding(ByVal BindingType As BindingTypes, _
                                  Optional ByVal EncryptionOption As EncryptionTypes = EncryptionTypes.None, _
                                  Optional ByVal MaxMessageSize As Integer = 65536, _
                                  Optional ByVal OrderedDelivery As Boolean = True, _
                                  Optional ByVal TimeoutSeconds As Integer = 0) As Binding

        Dim iEnterMark As Integer
        ' Nothing here means no message-level algorithm suite. It is set by the first Select Case
        ' and read by most binding branches to choose their security mode.
        Dim oSecurityAlgorithmSuite As SecurityAlgorithmSuite
        ' The normalized TimeoutSeconds as a TimeSpan. It is used as SendTimeout for NetTcp,
        ' WSDualHttp and NetNamedPipe, and also as OpenTimeout for WSDualHttp; the other branches
        ' ignore it.
        Dim oOpenCloseSendTimeout As TimeSpan

        ' Result of the second Select Case; it stays Nothing until a branch assigns it.
        Dim oBinding As Binding
        Dim oCustomBinding As CustomBinding

        Dim oNetMsmqBinding As NetMsmqBinding
        Dim oNetNamedPipeBinding As NetNamedPipeBinding
        Dim oNetTcpBinding As NetTcpBinding
        ' Typed as the base Binding because the UDP binding class is only created and configured
        ' through reflection below.
        Dim oUdpBinding As Binding
        Dim oWSHttpBinding As WSHttpBinding
        Dim oWSFederationHttpBinding As WSFederationHttpBinding
        Dim oWSDualHttpBinding As WSDualHttpBinding
        Dim oBasicHttpBinding As BasicHttpBinding
        Dim oWS2007FederationHttpBinding As WS2007FederationHttpBinding
        Dim oWS2007HttpBinding As WS2007HttpBinding

        ' Checked before the Try, so an uninitialized source throws without a matching
        ' SPIEnter and SPIExit pair and without an ErrAttach entry.
        If SPIBaseSource.IsSPICommonInitialized = False Then
            Throw New ApplicationException("InitServiceConfig was not called.")
        End If

        Try
            iEnterMark = SPIBaseSource.cSPI.SPIEnter("SPIComConfig.CreateBinding", EnterExitTraceLevels.Detail)

            ' Only zero is replaced; a negative value is left as it is.
            If MaxMessageSize = 0 Then
                MaxMessageSize = 65536
            End If

            ' The connection default is taken as is and not checked again, so whatever
            ' ConnectionConfig holds goes through the mapping below.
            If EncryptionOption = EncryptionTypes.None Then
                EncryptionOption = ConnectionConfig.DefaultEncryptionType
            End If

            ' Zero takes the configured default, which is not clamped; any other value is clamped
            ' into 15 to 300 seconds. For example, 5 becomes 15, -10 becomes 15, 600 becomes 300
            ' and 60 stays 60.
            If TimeoutSeconds = 0 Then
                TimeoutSeconds = ConnectionConfig.DefaultTimeoutSeconds
            ElseIf TimeoutSeconds < 15 Then
                TimeoutSeconds = 15
            ElseIf TimeoutSeconds > 300 Then
                TimeoutSeconds = 300
            End If
            oOpenCloseSendTimeout = TimeSpan.FromSeconds(TimeoutSeconds)

            ' The three options listed first yield Nothing, which tells the branches to use no
            ' message security; only NetTcp further tells the two transport options apart. Any
            ' option not listed falls to Basic256.
            Select Case EncryptionOption
                Case MFTEnums.EncryptionTypes.NoEncryption, MFTEnums.EncryptionTypes.EncryptOnlyTransport, _
                     MFTEnums.EncryptionTypes.EncryptOnlyMessageAndTransport
                    oSecurityAlgorithmSuite = Nothing
                Case MFTEnums.EncryptionTypes.Basic256_RSA
                    oSecurityAlgorithmSuite = SecurityAlgorithmSuite.Basic256
                Case MFTEnums.EncryptionTypes.Basic256_RSA15
                    oSecurityAlgorithmSuite = SecurityAlgorithmSuite.Basic256Rsa15
                Case MFTEnums.EncryptionTypes.Basic256_SHA256
                    oSecurityAlgorithmSuite = SecurityAlgorithmSuite.Basic256Sha256
                Case MFTEnums.EncryptionTypes.Basic256_SHA256_RSA15
                    oSecurityAlgorithmSuite = SecurityAlgorithmSuite.Basic256Sha256Rsa15
                Case MFTEnums.EncryptionTypes.TripleDES_SHA
                    oSecurityAlgorithmSuite = SecurityAlgorithmSuite.TripleDes
                Case MFTEnums.EncryptionTypes.TripleDES_RSA15
                    oSecurityAlgorithmSuite = SecurityAlgorithmSuite.TripleDesRsa15
                Case MFTEnums.EncryptionTypes.TripleDES_SHA256
                    oSecurityAlgorithmSuite = SecurityAlgorithmSuite.TripleDesSha256
                Case MFTEnums.EncryptionTypes.TripleDES_SHA256_RSA15
                    oSecurityAlgorithmSuite = SecurityAlgorithmSuite.TripleDesSha256Rsa15
                Case Else
                    oSecurityAlgorithmSuite = SecurityAlgorithmSuite.Basic256
            End Select

            Select Case BindingType
                ' Plain and federation TCP start from the same NetTcpBinding; the federation
                ' variant is wrapped in a CustomBinding only after all settings are applied.
                Case MFTEnums.BindingTypes.NetTcpBinding, MFTEnums.BindingTypes.NetTcpFederationBinding
                    'NetTcpBinding
                    oNetTcpBinding = New NetTcpBinding()

                    With oNetTcpBinding
                        .CloseTimeout = New TimeSpan(0, 1, 0)
                        ' The two listed program ids get 20000 concurrent connections and every
                        ' other program gets 100; ListenBacklog then copies whichever value was
                        ' chosen.
                        If SPIBaseSource.cSPI.SPIProgramId = SPIProgramIds.MFTWCFUnitTestsDB _
                        OrElse SPIBaseSource.cSPI.SPIProgramId = SPIProgramIds.MFTWCFServiceDB Then
                            .MaxConnections = 20000
                        Else
                            .MaxConnections = 100
                        End If
                        .ListenBacklog = .MaxConnections
                        ' The pool holds one hundred messages' worth, with a 512 KB floor: 65536
                        ' gives 6,553,600, while 4096 gives 409,600 and is raised to 524,288. The
                        ' product is Integer arithmetic, so a MaxMessageSize above 21,474,836
                        ' overflows Integer before the floor check and, with VB's default overflow
                        ' checking, goes to the Catch.
                        .MaxBufferPoolSize = MaxMessageSize * 100I
                        If .MaxBufferPoolSize < 512I * 1024I Then
                            .MaxBufferPoolSize = 512I * 1024I
                        End If
                        ' Both limits get MaxMessageSize; WCF requires MaxBufferSize and
                        ' MaxReceivedMessageSize to match in buffered transfer mode.
                        .MaxBufferSize = MaxMessageSize
                        .MaxReceivedMessageSize = MaxMessageSize
                        .OpenTimeout = New TimeSpan(0, 1, 0)
                        .PortSharingEnabled = False
                        With .ReaderQuotas
                            .MaxDepth = 32I
                            ' String content is fixed at 1 MB here, independent of MaxMessageSize,
                            ' while array length and bytes per read track MaxMessageSize.
                            .MaxStringContentLength = 1024I * 1024I
                            .MaxArrayLength = MaxMessageSize
                            .MaxBytesPerRead = MaxMessageSize
                            .MaxNameTableCharCount = 32I * 1024I
                        End With
                        ' The receive timeout is a fixed 15 minutes and DebugMode does not change
                        ' it in this branch.
                        .ReceiveTimeout = TimeSpan.FromMinutes(15)
                        ' The caller's OrderedDelivery is overridden because reliable sessions are
                        ' off for TCP, so the final log reports OrderedDelivery=False.
                        OrderedDelivery = False
                        .ReliableSession.Enabled = False
                        .ReliableSession.Ordered = False
                        ' Without a suite, the encryption option alone picks the mode:
                        ' message-and-transport uses transport security with message credentials,
                        ' transport-only uses transport security, and anything else uses no
                        ' security, where the Sign protection level has no effect. With a suite,
                        ' security is message-level only.
                        If oSecurityAlgorithmSuite Is Nothing Then
                            If EncryptionOption = EncryptionTypes.EncryptOnlyMessageAndTransport Then
                                .Security.Mode = SecurityMode.TransportWithMessageCredential
                                .Security.Transport.ProtectionLevel = ProtectionLevel.EncryptAndSign
                            ElseIf EncryptionOption = EncryptionTypes.EncryptOnlyTransport Then
                                .Security.Mode = SecurityMode.Transport
                                .Security.Transport.ProtectionLevel = ProtectionLevel.EncryptAndSign
                            Else
                                .Security.Mode = SecurityMode.None
                                .Security.Transport.ProtectionLevel = ProtectionLevel.Sign
                            End If
                            ' Windows credentials are set for both transport and message in every
                            ' no-suite case; each takes effect only in a mode that uses it.
                            .Security.Transport.ClientCredentialType = TcpClientCredentialType.Windows
                            .Security.Message.ClientCredentialType = MessageCredentialType.Windows
                        Else
                            .Security.Mode = SecurityMode.Message
                            .Security.Message.AlgorithmSuite = oSecurityAlgorithmSuite
                            .Security.Message.ClientCredentialType = MessageCredentialType.Windows
                        End If
                        ' The normalized timeout applies to sends, while open and close keep one
                        ' minute. DebugMode raises all three to five minutes, replacing the
                        ' normalized send timeout.
                        .SendTimeout = oOpenCloseSendTimeout
                        If SPIBaseSource.cSPI.DebugMode Then
                            .SendTimeout = New TimeSpan(0, 5, 0)
                            .OpenTimeout = New TimeSpan(0, 5, 0)
                            .CloseTimeout = New TimeSpan(0, 5, 0)
                        End If
                        ' Builds a multi-line dump of the effective NetTcp settings only when
                        ' logging is active; each optional section is skipped when its settings
                        ' object is Nothing.
                        If SPIBaseSource.cSPI.cSPILog.LogIsActive Then
                            Dim sb As New StringBuilder(4096)
                            sb.Append("NetTcpBinding ")
                            sb.AppendFormat("OpenTimeout={0}", .OpenTimeout)
                            sb.AppendFormat(", ReceiveTimeout={0}", .ReceiveTimeout)
                            sb.AppendFormat(", SendTimeout={0}", .SendTimeout)
                            sb.AppendFormat(", CloseTimeout={0}", .CloseTimeout)
                            sb.Append(Environment.NewLine)
                            sb.Append("    ")
                            sb.AppendFormat("MaxConnections={0:n0}", .MaxConnections)
                            sb.AppendFormat(", ListenBacklog={0:n0}", .ListenBacklog)
                            sb.Append(Environment.NewLine)
                            sb.Append("    ")
                            sb.AppendFormat("MaxBufferSize={0:n0}", .MaxBufferSize)
                            sb.AppendFormat(", MaxBufferPoolSize={0:n0}", .MaxBufferPoolSize)
                            sb.AppendFormat(", MaxReceivedMessageSize={0:n0}", .MaxReceivedMessageSize)
                            sb.Append(Environment.NewLine)
                            sb.Append("    ReaderQuotas ")
                            sb.AppendFormat("MaxArrayLength={0:n0}", .ReaderQuotas.MaxArrayLength)
                            sb.AppendFormat(", MaxBytesPerRead={0:n0}", .ReaderQuotas.MaxBytesPerRead)
                            sb.AppendFormat(", MaxDepth={0:n0}", .ReaderQuotas.MaxDepth)
                            sb.Append(Environment.NewLine)
                            sb.Append("        ")
                            sb.AppendFormat("MaxNameTableCharCount={0:n0}", .ReaderQuotas.MaxNameTableCharCount)
                            sb.AppendFormat(", MaxStringContentLength={0:n0}", .ReaderQuotas.MaxStringContentLength)
                            sb.Append(Environment.NewLine)
                            sb.Append("    ")
                            sb.AppendFormat("PortSharingEnabled={0}", .PortSharingEnabled)
                            sb.AppendFormat(", Scheme={0}", .Scheme)
                            sb.AppendFormat(", TransactionFlow={0}", .TransactionFlow)
                            sb.AppendFormat(", TransactionProtocol={0}", .TransactionProtocol.ToString)
                            sb.AppendFormat(", TransferMode={0}", .TransferMode)
                            sb.Append(Environment.NewLine)
                            sb.Append("    ")
                            sb.AppendFormat("Name={0}", .Name)
                            sb.AppendFormat(", EnvelopeVersion={0}", .EnvelopeVersion)
                            sb.AppendFormat(", HostNameComparisonMode={0}", .HostNameComparisonMode)
                            sb.AppendFormat(", MessageVersion={0}", .MessageVersion)
                            sb.AppendFormat(", Namespace={0}", .Namespace)
                            If .ReliableSession IsNot Nothing Then
                                sb.Append(Environment.NewLine)
                                sb.Append("    ReliableSession ")
                                sb.AppendFormat("Enabled={0}", .ReliableSession.Enabled)
                                sb.AppendFormat(", InactivityTimeout={0}", .ReliableSession.InactivityTimeout)
                                sb.AppendFormat(", Ordered={0}", .ReliableSession.Ordered)
                            End If
                            If .Security IsNot Nothing Then
                                sb.Append(Environment.NewLine)
                                sb.Append("    Security ")
                                sb.AppendFormat("Mode={0}", .Security.Mode)
                                If .Security.Message IsNot Nothing Then
                                    sb.AppendFormat(", Message.ClientCredentialType={0}", .Security.Message.ClientCredentialType)
                                End If
                                If .Security.Transport IsNot Nothing Then
                                    sb.AppendFormat(", Transport.ProtectionLevel={0}", .Security.Transport.ProtectionLevel)
                                    sb.AppendFormat(", Transport.ClientCredentialType={0}", .Security.Transport.ClientCredentialType)
                                    ' The property is read only through the helper; see
                                    ' ExtendedProtectionPresent.
                                    If ExtendedProtectionPresent(.Security.Transport) Then
                                        sb.Append(", Transport.ExtendedProtectionPolicy=Present")
                                    End If
                                End If
                            End If
                            SPIBaseSource.cSPI.cSPILog.InsertMsg(sb.ToString, True, True)
                        End If
                    End With
                    ' For the federation variant, the configured TCP binding is turned into its
                    ' binding elements and each message encoding element is swapped for an MTOM
                    ' one with its own quotas.
                    If BindingType = BindingTypes.NetTcpFederationBinding Then
                        oCustomBinding = New CustomBinding(oNetTcpBinding)
                        ' The loop bound is computed once and replacement keeps the element count,
                        ' so each index is visited once and a freshly inserted MTOM element is not
                        ' processed again.
                        For iCtr As Integer = 0 To oCustomBinding.Elements.Count() - 1 Step 1
                            If TypeOf (oCustomBinding.Elements.Item(iCtr)) Is MessageEncodingBindingElement Then
                                Dim oMtomEncodingBindingElement As New MtomMessageEncodingBindingElement()

                                ' Set the properties for the new message encoding element:
                                oMtomEncodingBindingElement.MaxBufferSize = MaxMessageSize
                                ' These quotas do not copy the NetTcp binding's:
                                ' MaxStringContentLength follows MaxMessageSize instead of 1 MB,
                                ' and MaxBytesPerRead is 32 KB instead of MaxMessageSize.
                                oMtomEncodingBindingElement.MaxReadPoolSize = 64
                                oMtomEncodingBindingElement.MaxWritePoolSize = 16
                                With oMtomEncodingBindingElement.ReaderQuotas
                                    .MaxDepth = 32I
                                    .MaxStringContentLength = MaxMessageSize
                                    .MaxArrayLength = MaxMessageSize
                                    .MaxBytesPerRead = 32I * 1024I
                                    .MaxNameTableCharCount = 32I * 1024I
                                End With

                                ' Replace the original text encoding element
                                ' with the new one.
                                oCustomBinding.Elements(iCtr) = oMtomEncodingBindingElement
                                ' Logged once for each encoding element replaced.
                                If SPIBaseSource.cSPI.cSPILog.LogIsActive Then
                                    SPIBaseSource.cSPI.cSPILog.InsertMsg("Binding altered to Mtom", True, True)
                                End If
                            End If

                        Next iCtr

                        ' Federation callers receive a CustomBinding rather than a NetTcpBinding,
                        ' so code that casts the result must allow for both.
                        oBinding = oCustomBinding
                    Else
                        oBinding = oNetTcpBinding
                    End If

                ' The plain and federation variants are configured identically; nothing in this
                ' branch tells them apart.
                Case MFTEnums.BindingTypes.BasicHttpBinding, MFTEnums.BindingTypes.BasicHttpFederationBinding
                    ' BasicHttpBinding
                    oBasicHttpBinding = New BasicHttpBinding
                    With oBasicHttpBinding
                        ' The pool holds three messages with no floor, so 65536 gives 196,608;
                        ' this is again Integer arithmetic.
                        .MaxBufferPoolSize = MaxMessageSize * 3I
                        .MaxBufferSize = MaxMessageSize
                        .MaxReceivedMessageSize = MaxMessageSize
                        .MessageEncoding = WSMessageEncoding.Mtom
                        With .ReaderQuotas
                            .MaxDepth = 32I
                            .MaxStringContentLength = MaxMessageSize
                            .MaxArrayLength = MaxMessageSize
                            .MaxBytesPerRead = 32I * 1024I
                            .MaxNameTableCharCount = 32I * 1024I
                        End With
                        ' With a suite, transport security is selected and the suite is written to
                        ' the message settings. Windows is the transport client credential either
                        ' way.
                        If oSecurityAlgorithmSuite Is Nothing Then
                            .Security.Mode = BasicHttpSecurityMode.None
                        Else
                            .Security.Mode = BasicHttpSecurityMode.Transport
                            .Security.Message.AlgorithmSuite = oSecurityAlgorithmSuite
                        End If
                        .Security.Transport.ClientCredentialType = HttpClientCredentialType.Windows
                        ' Only the send and open timeouts are raised in DebugMode; the normalized
                        ' TimeoutSeconds is not used by this branch at all.
                        If SPIBaseSource.cSPI.DebugMode Then
                            .SendTimeout = New TimeSpan(0, 5, 0)
                            .OpenTimeout = New TimeSpan(0, 5, 0)
                        End If
                    End With
                    oBinding = oBasicHttpBinding

                ' Both variants get the same settings. The reliable session is on and honours the
                ' caller's OrderedDelivery, and security is None or message-level depending on the
                ' suite, with Windows message credentials in both cases.
                Case MFTEnums.BindingTypes.WSHttpBinding, MFTEnums.BindingTypes.WSHttpFederationBinding
                    ' WSHttpBinding
                    oWSHttpBinding = New WSHttpBinding
                    With oWSHttpBinding
                        .MaxBufferPoolSize = MaxMessageSize * 3I
                        .MaxReceivedMessageSize = MaxMessageSize
                        .MessageEncoding = WSMessageEncoding.Mtom
                        With .ReaderQuotas
                            .MaxDepth = 32I
                            .MaxStringContentLength = MaxMessageSize
                            .MaxArrayLength = MaxMessageSize
                            .MaxBytesPerRead = 32I * 1024I
                            .MaxNameTableCharCount = 32I * 1024I
                        End With
                        .ReceiveTimeout = TimeSpan.FromMinutes(15)
                        .ReliableSession.Enabled = True
                        .ReliableSession.Ordered = OrderedDelivery
                        If oSecurityAlgorithmSuite Is Nothing Then
                            .Security.Mode = SecurityMode.None
                        Else
                            .Security.Mode = SecurityMode.Message
                            .Security.Message.AlgorithmSuite = oSecurityAlgorithmSuite
                        End If
                        .Security.Message.ClientCredentialType = MessageCredentialType.Windows
                        If SPIBaseSource.cSPI.DebugMode Then
                            .SendTimeout = New TimeSpan(0, 5, 0)
                            .OpenTimeout = New TimeSpan(0, 5, 0)
                        End If
                    End With
                    oBinding = oWSHttpBinding

                Case MFTEnums.BindingTypes.WSDualHttpBinding
                    ' WSDualHttpBinding
                    oWSDualHttpBinding = New WSDualHttpBinding
                    With oWSDualHttpBinding
                        ' WSDualHttp is the only branch that uses the normalized timeout for opens
                        ' as well as sends.
                        .CloseTimeout = New TimeSpan(0, 1, 0)
                        ' The pool holds ten messages with the 512 KB floor: 65536 gives 655,360,
                        ' while 32768 gives 327,680 and is raised to 524,288.
                        .MaxBufferPoolSize = MaxMessageSize * 10I
                        If .MaxBufferPoolSize < 512I * 1024I Then
                            .MaxBufferPoolSize = 512I * 1024I
                        End If
                        .MaxReceivedMessageSize = MaxMessageSize
                        .MessageEncoding = WSMessageEncoding.Mtom
                        .OpenTimeout = oOpenCloseSendTimeout
                        With .ReaderQuotas
                            .MaxDepth = 32I
                            ' String content is fixed at 128 KB here, not tied to MaxMessageSize.
                            .MaxStringContentLength = 128I * 1024I
                            .MaxArrayLength = MaxMessageSize
                            .MaxBytesPerRead = MaxMessageSize
                            .MaxNameTableCharCount = 32I * 1024I
                        End With
                        ' DebugMode doubles the receive timeout to 30 minutes, and the
                        ' reliable-session inactivity timeout below copies whichever value
                        ' results.
                        If SPIBaseSource.cSPI.DebugMode = False Then
                            .ReceiveTimeout = TimeSpan.FromMinutes(15)
                        Else
                            .ReceiveTimeout = TimeSpan.FromMinutes(30)
                        End If
                        .ReliableSession.Ordered = OrderedDelivery
                        .ReliableSession.InactivityTimeout = .ReceiveTimeout
                        If oSecurityAlgorithmSuite Is Nothing Then
                            .Security.Mode = WSDualHttpSecurityMode.None
                        Else
                            .Security.Mode = WSDualHttpSecurityMode.Message
                            .Security.Message.AlgorithmSuite = oSecurityAlgorithmSuite
                        End If
                        .Security.Message.ClientCredentialType = MessageCredentialType.Windows
                        .SendTimeout = oOpenCloseSendTimeout
                        ' The clamp keeps any non-zero TimeoutSeconds at five minutes or less, so
                        ' in DebugMode the ten-minute override applies whenever TimeoutSeconds was
                        ' non-zero. Only a configured default of ten minutes or more escapes it.
                        If SPIBaseSource.cSPI.DebugMode AndAlso oOpenCloseSendTimeout < TimeSpan.FromMinutes(10) Then
                            .SendTimeout = New TimeSpan(0, 10, 0)
                            .OpenTimeout = New TimeSpan(0, 10, 0)
                            .CloseTimeout = New TimeSpan(0, 10, 0)
                        End If
                    End With
                    oBinding = oWSDualHttpBinding

                Case MFTEnums.BindingTypes.NetNamedPipeBinding
                    'NetNamedPipeBinding
                    oNetNamedPipeBinding = New NetNamedPipeBinding()
                    ' No security property is set in this branch, so the named-pipe binding keeps
                    ' its defaults and the encryption option and suite are ignored.
                    With oNetNamedPipeBinding
                        .CloseTimeout = New TimeSpan(0, 1, 0)
                        ' The pool holds fifty messages with the 512 KB floor: 65536 gives
                        ' 3,276,800, and any size below 10,486 is raised to 524,288.
                        .MaxBufferPoolSize = MaxMessageSize * 50I
                        If .MaxBufferPoolSize < 512I * 1024I Then
                            .MaxBufferPoolSize = 512I * 1024I
                        End If
                        .MaxBufferSize = MaxMessageSize
                        ' The program-id rule is the same as for NetTcp, but other programs get
                        ' 500 connections instead of 100.
                        If SPIBaseSource.cSPI.SPIProgramId = SPIProgramIds.MFTWCFUnitTestsDB _
                        OrElse SPIBaseSource.cSPI.SPIProgramId = SPIProgramIds.MFTWCFServiceDB Then
                            .MaxConnections = 20000
                        Else
                            .MaxConnections = 500
                        End If
                        .MaxReceivedMessageSize = MaxMessageSize
                        .OpenTimeout = New TimeSpan(0, 1, 0)
                        With .ReaderQuotas
                            .MaxDepth = 32I
                            .MaxStringContentLength = MaxMessageSize
                            .MaxArrayLength = MaxMessageSize
                            .MaxBytesPerRead = MaxMessageSize
                            .MaxNameTableCharCount = 32I * 1024I
                        End With
                        .ReceiveTimeout = TimeSpan.FromMinutes(15)
                        .SendTimeout = oOpenCloseSendTimeout
                        If SPIBaseSource.cSPI.DebugMode Then
                            .SendTimeout = New TimeSpan(0, 5, 0)
                            .OpenTimeout = New TimeSpan(0, 5, 0)
                            .CloseTimeout = New TimeSpan(0, 5, 0)
                        End If
                    End With
                    oBinding = oNetNamedPipeBinding

                Case MFTEnums.BindingTypes.NetMsmqBinding
                    'NetMsmqBinding
                    oNetMsmqBinding = New NetMsmqBinding()
                    ' MSMQ keeps its default timeouts apart from the DebugMode override; the
                    ' normalized TimeoutSeconds is not applied.
                    With oNetMsmqBinding
                        .MaxBufferPoolSize = MaxMessageSize * 3I
                        .MaxReceivedMessageSize = MaxMessageSize
                        With .ReaderQuotas
                            .MaxDepth = 32I
                            .MaxStringContentLength = MaxMessageSize
                            .MaxArrayLength = MaxMessageSize
                            .MaxBytesPerRead = 32I * 1024I
                            .MaxNameTableCharCount = 32I * 1024I
                        End With
                        If oSecurityAlgorithmSuite Is Nothing Then
                            .Security.Mode = NetMsmqSecurityMode.None
                        Else
                            .Security.Mode = NetMsmqSecurityMode.Message
                            .Security.Message.AlgorithmSuite = oSecurityAlgorithmSuite
                        End If
                        .Security.Message.ClientCredentialType = MessageCredentialType.Windows
                        If SPIBaseSource.cSPI.DebugMode Then
                            .SendTimeout = New TimeSpan(0, 5, 0)
                            .OpenTimeout = New TimeSpan(0, 5, 0)
                        End If
                    End With
                    oBinding = oNetMsmqBinding

                ' The normalized size, the caller's OrderedDelivery and the suite are passed on;
                ' the timeout is not, and that method does not use it.
                Case MFTEnums.BindingTypes.NetTcpContextBinding
                    'NetTcpContextBinding
                    oBinding = CreateNetTcpContextBinding(MaxMessageSize, OrderedDelivery, oSecurityAlgorithmSuite)

                ' The WS2007 and WSFederation branches set only sizes, MTOM, reliable session and
                ' DebugMode timeouts. Neither the suite nor the encryption option is applied, so
                ' security stays at the binding defaults.
                Case BindingTypes.WS2007FederationHttpBinding
                    ' WS2007FederationHttpBinding
                    oWS2007FederationHttpBinding = New WS2007FederationHttpBinding
                    With oWS2007FederationHttpBinding
                        .MaxBufferPoolSize = MaxMessageSize * 3
                        .MaxReceivedMessageSize = MaxMessageSize
                        .MessageEncoding = WSMessageEncoding.Mtom
                        With .ReaderQuotas
                            .MaxDepth = 32I
                            .MaxStringContentLength = MaxMessageSize
                            .MaxArrayLength = MaxMessageSize
                            .MaxBytesPerRead = 32I * 1024I
                            .MaxNameTableCharCount = 32I * 1024I
                        End With
                        .ReceiveTimeout = TimeSpan.FromMinutes(15)
                        .ReliableSession.Enabled = True
                        .ReliableSession.Ordered = OrderedDelivery
                        If SPIBaseSource.cSPI.DebugMode Then
                            .SendTimeout = New TimeSpan(0, 5, 0)
                            .OpenTimeout = New TimeSpan(0, 5, 0)
                        End If
                    End With
                    oBinding = oWS2007FederationHttpBinding

                ' The settings match the WS2007 federation branch; security is again left at the
                ' binding default.
                Case BindingTypes.WS2007HttpBinding
                    ' WS2007HttpBinding 
                    oWS2007HttpBinding = New WS2007HttpBinding
                    With oWS2007HttpBinding
                        .MaxBufferPoolSize = MaxMessageSize * 3
                        .MaxReceivedMessageSize = MaxMessageSize
                        .MessageEncoding = WSMessageEncoding.Mtom
                        .ReceiveTimeout = TimeSpan.FromMinutes(15)
                        With .ReaderQuotas
                            .MaxDepth = 32I
                            .MaxStringContentLength = MaxMessageSize
                            .MaxArrayLength = MaxMessageSize
                            .MaxBytesPerRead = 32I * 1024I
                            .MaxNameTableCharCount = 32I * 1024I
                        End With
                        .ReliableSession.Enabled = True
                        .ReliableSession.Ordered = OrderedDelivery
                        If SPIBaseSource.cSPI.DebugMode Then
                            .SendTimeout = New TimeSpan(0, 5, 0)
                            .OpenTimeout = New TimeSpan(0, 5, 0)
                        End If
                    End With
                    oBinding = oWS2007HttpBinding

                ' The settings match the WS2007 branches, with the same security left at the
                ' binding default.
                Case BindingTypes.WSFederationHttpBinding
                    ' WSFederationHttpBinding
                    oWSFederationHttpBinding = New WSFederationHttpBinding
                    With oWSFederationHttpBinding
                        .MaxBufferPoolSize = MaxMessageSize * 3
                        .MaxReceivedMessageSize = MaxMessageSize
                        .MessageEncoding = WSMessageEncoding.Mtom
                        .ReceiveTimeout = TimeSpan.FromMinutes(15)
                        With .ReaderQuotas
                            .MaxDepth = 32I
                            .MaxStringContentLength = MaxMessageSize
                            .MaxArrayLength = MaxMessageSize
                            .MaxBytesPerRead = 32I * 1024I
                            .MaxNameTableCharCount = 32I * 1024I
                        End With
                        .ReliableSession.Enabled = True
                        .ReliableSession.Ordered = OrderedDelivery
                        If SPIBaseSource.cSPI.DebugMode Then
                            .SendTimeout = New TimeSpan(0, 5, 0)
                            .OpenTimeout = New TimeSpan(0, 5, 0)
                        End If
                    End With
                    oBinding = oWSFederationHttpBinding

                ' Ordered delivery is cleared for UDP, so the final log reports it as False.
                Case BindingTypes.UdpBinding
                    OrderedDelivery = False
                    Dim oType As Type
                    ' The binding is created by name from the System.ServiceModel.Channels
                    ' assembly, so no compile-time reference to UdpBinding is needed. A failed
                    ' load or a Nothing instance raises an exception that goes to the Catch.
                    oUdpBinding = DirectCast([Assembly].Load(New AssemblyName("System.ServiceModel.Channels, Version=4.0.0.0, Culture=neutral, PublicKeyToken=31bf3856ad364e35")).CreateInstance("System.ServiceModel.UdpBinding"), Binding)
                    oType = oUdpBinding.GetType
                    ' Properties are set by name; if one were missing, GetProperty would return
                    ' Nothing and the SetValue call would throw into the Catch.
                    oType.GetProperty("MaxBufferPoolSize").SetValue(oUdpBinding, MaxMessageSize * 3I, Nothing)
                    oType.GetProperty("MaxReceivedMessageSize").SetValue(oUdpBinding, MaxMessageSize, Nothing)
                    ' The custom binding is built from the elements the UDP binding creates at
                    ' this point. Size settings must therefore be applied before this
                    ' constructor, not on oUdpBinding afterwards.
                    oCustomBinding = New CustomBinding(oUdpBinding)
                    ' This is the same single-pass element replacement as the TCP federation
                    ' branch, but with binary encoding.
                    For iCtr As Integer = 0 To oCustomBinding.Elements.Count() - 1 Step 1
                        If TypeOf (oCustomBinding.Elements.Item(iCtr)) Is MessageEncodingBindingElement Then
                            ' Unlike every other branch, MaxNameTableCharCount here follows
                            ' MaxMessageSize rather than being fixed at 32 K.
                            Dim oBinaryEncodingBindingElement As New BinaryMessageEncodingBindingElement()

                            ' Set the properties for the new message encoding element:
                            oBinaryEncodingBindingElement.MaxReadPoolSize = 64
                            oBinaryEncodingBindingElement.MaxWritePoolSize = 16
                            With oBinaryEncodingBindingElement.ReaderQuotas
                                .MaxDepth = 32I
                                .MaxStringContentLength = MaxMessageSize
                                .MaxArrayLength = MaxMessageSize
                                .MaxBytesPerRead = MaxMessageSize
                                .MaxNameTableCharCount = MaxMessageSize
                            End With

                            ' Replace the original text encoding element
                            ' with the new one.
                            oCustomBinding.Elements(iCtr) = oBinaryEncodingBindingElement
                            If SPIBaseSource.cSPI.cSPILog.LogIsActive Then
                                SPIBaseSource.cSPI.cSPILog.InsertMsg("Binding altered to Binary", True, True)
                            End If
                        End If
                    Next iCtr
                    ' UDP callers also receive a CustomBinding.
                    oBinding = oCustomBinding

                Case Else
                    ' Unlisted binding types return Nothing. The final settings log is
                    ' skipped, but Finally still calls SPIExit.
                    Return Nothing

            End Select

            ' Logs the values after normalization: a size of 0 shows as 65,536, None shows as the
            ' default encryption type, and OrderedDelivery shows False for TCP and UDP because
            ' those branches cleared it.
            If SPIBaseSource.cSPI.cSPILog.LogIsActive Then
                SPIBaseSource.cSPI.cSPILog.InsertMsg(String.Format("CreateBinding BindingType={0}, EncryptionType={1}, MaxMessageSize={2:n0}, OrderedDelivery={3}" _
                                                     + Environment.NewLine + "OpenTimeout={4}, SendTimeout={5}, CloseTimeout={6}", _
                                                     BindingType.ToString, EncryptionOption.ToString, MaxMessageSize, OrderedDelivery, _
                                                     oBinding.OpenTimeout, oBinding.SendTimeout, oBinding.CloseTimeout), True, True)
            End If

        Catch ex As Exception
            ' Attaches the exception to the SPI error record, then Throw rethrows it with its
            ' original stack; SPIExit still runs in Finally afterwards.
            SPIBaseSource.cSPI.SPI_ErrAttach(0, "", False, -1, False, EventSeverity.None, EventCategory.None, ex, "")
            Throw
        Finally
            ' Runs on every path, including the early Return. If SPIEnter itself threw,
            ' the mark passed here is the default 0.
            SPIBaseSource.cSPI.SPIExit(iEnterMark)
        End Try

        ' Reached only when no exception occurred and a branch assigned oBinding.
        Return oBinding
    End Function

    ''' <summary>
    ''' The NetTcpContextBinding case of CreateBinding, in a method of its own so that a runtime without
    ''' that class (Mono) fails only this case and still compiles CreateBinding.
    ''' </summary>
    Private Function CreateNetTcpContextBinding(ByVal MaxMessageSize As Integer, ByVal OrderedDelivery As Boolean, _
                                                ByVal oSecurityAlgorithmSuite As SecurityAlgorithmSuite) As Binding
        Dim oNetTcpContextBinding As NetTcpContextBinding
        oNetTcpContextBinding = New NetTcpContextBinding()
        With oNetTcpContextBinding
            ' Unlike the plain NetTcp branch, MaxConnections is 20000 for every program, the pool
            ' holds three messages with no floor, the reliable session is enabled and ordered per
            ' the caller, and the normalized send timeout is not applied.
            .MaxBufferPoolSize = MaxMessageSize * 3I
            .MaxBufferSize = MaxMessageSize
            .MaxConnections = 20000
            .MaxReceivedMessageSize = MaxMessageSize
            With .ReaderQuotas
                .MaxDepth = 32I
                .MaxStringContentLength = MaxMessageSize
                .MaxArrayLength = MaxMessageSize
                .MaxBytesPerRead = 32I * 1024I
                .MaxNameTableCharCount = 32I * 1024I
            End With
            .ReceiveTimeout = TimeSpan.FromMinutes(15)
            .ReliableSession.Enabled = True
            .ReliableSession.Ordered = OrderedDelivery
            ' The suite rule matches WSHttp: no security without a suite, message security with
            ' it, and Windows message credentials in both cases.
            If oSecurityAlgorithmSuite Is Nothing Then
                .Security.Mode = SecurityMode.None
            Else
                .Security.Mode = SecurityMode.Message
                .Security.Message.AlgorithmSuite = oSecurityAlgorithmSuite
            End If
            .Security.Message.ClientCredentialType = MessageCredentialType.Windows
            If SPIBaseSource.cSPI.DebugMode Then
                .SendTimeout = New TimeSpan(0, 5, 0)
                .OpenTimeout = New TimeSpan(0, 5, 0)
            End If
        End With
        Return oNetTcpContextBinding
    End Function

    ''' <summary>
    ''' Whether the transport has an extended protection policy, for CreateBinding's log. In a method
    ''' of its own because Mono's TcpTransportSecurity lacks the property: there only this call
    ''' fails (while the log is active), not the whole of CreateBinding.
    ''' </summary>
    Private Shared Function ExtendedProtectionPresent(ByVal Transport As TcpTransportSecurity) As Boolean
        ' Reading the property is the whole test; the policy's contents are not examined.
        Return Transport.ExtendedProtectionPolicy IsNot Nothing
    End Function

End Class
