Imports System.IO
Imports System.Runtime.InteropServices
Imports SPIStdBaseLib
Imports SPIStdBaseLib.SPIBase
Imports SPIStdEnumLib.MFTEnums

Partial Public Class SPIComConfig
    Implements IDisposable

    Private _ConfigPath As String = ""
    ''' <summary>The XML file that holds the local configuration, as given to InitServiceConfig.</summary>
    Public ReadOnly Property ConfigPath As String
        Get
            Return _ConfigPath
        End Get
    End Property

    ''' <summary>Whether the local computer gets default connections when it has none.</summary>
    Public Property AllowDefaultLocalConnections As Boolean = True

    ''' <summary>Set by the local configuration utility, which lists only what is configured.</summary>
    Public Property ForLocalConfigUtility As Boolean
        Get
            Return _ForLocalConfigUtility
        End Get
        Set(value As Boolean)
            _ForLocalConfigUtility = value
        End Set
    End Property

    ''' <summary>With this set, default agents are made only for configuration, not for outbound data.</summary>
    Public Property OutboundStatusOnly As Boolean

    ''' <summary>
    ''' Starts the configuration: loads (or creates) the local XML configuration at ConfigPath and
    ''' merges in the shared remote configuration named by the registry.
    ''' </summary>
    Public Sub InitServiceConfig(ByVal ConfigPath As String)
        Dim lEnterExitId As Integer
        Try
            lEnterExitId = cSPI.SPIEnter("SPIComConfig.InitServiceConfig " & ConfigPath)
            _ConfigPath = ConfigPath
            SPIBaseSource.IsSPICommonInitialized = True
            LoadLocalXMLDB()
            MergeInRemoteConfiguration()
        Catch ex As Exception
            SPI_AssertErrAttach(ex)
            Throw
        Finally
            cSPI.SPIExit(lEnterExitId)
        End Try
    End Sub

    ''' <summary>
    ''' Coerces null values in the non-key columns of db to usable defaults, so that rows read from
    ''' an older or hand-made file can be read through the typed columns. A service config that
    ''' names no database belongs to the local one (Guid.Empty), where db holds that database.
    ''' </summary>
    Friend Sub ValidateConfigDB(ByVal db As DBAgentConfig)
        For Each t As DataTable In db.Tables
            For Each r As DataRow In t.Rows
                If r.RowState = DataRowState.Deleted Then Continue For
                If t Is db.ServiceConfigs AndAlso r.IsNull(db.ServiceConfigs.DBGUIDColumn) AndAlso db.SourceDatabases.FindByDBGUID(Guid.Empty) IsNot Nothing Then r(db.ServiceConfigs.DBGUIDColumn) = Guid.Empty
                For Each c As DataColumn In t.Columns
                    If Not r.IsNull(c) OrElse c.DataType Is GetType(Guid) OrElse t.PrimaryKey.Contains(c) Then Continue For
                    If c.DefaultValue IsNot DBNull.Value Then
                        r(c) = c.DefaultValue
                    ElseIf c.DataType Is GetType(String) Then
                        r(c) = ""
                    ElseIf c.DataType Is GetType(Date) Then
                        r(c) = DBDateZero
                    ElseIf c.ColumnName.EndsWith("PercentOfNet") Then
                        r(c) = 1
                    Else
                        r(c) = Convert.ChangeType(0, c.DataType)
                    End If
                Next
            Next
        Next
    End Sub

    ''' <summary>Finds the service configuration of a computer, or creates it with its default agents.</summary>
    Public Function FindOrCreateServiceConfig(ByVal ComputerName As String, ByVal AccessName As String, ByVal ConfigFlags As AgentConfig_Flags,
                                              ByVal BindingType As BindingTypes, ByVal EncryptionType As EncryptionTypes,
                                              Optional ByVal PortNumber As Integer = 0,
                                              Optional ByVal ServiceConfigsFlags As Server_ServiceConfigsFlags = Server_ServiceConfigsFlags.None) As ServiceConfig
        Return FindOrCreateServiceConfig2(ComputerName, True, AccessName, ConfigFlags, BindingType, EncryptionType, PortNumber, ServiceConfigsFlags)
    End Function

    ''' <summary>
    ''' Finds the service configuration of a computer (names compare without case). A computer with
    ''' no ServiceConfigs row gets one; with CreateDefaults its default agents are made from the
    ''' agent arguments.
    ''' </summary>
    Public Function FindOrCreateServiceConfig2(ByVal ComputerName As String, ByVal CreateDefaults As Boolean, ByVal AccessName As String,
                                               ByVal ConfigFlags As AgentConfig_Flags, ByVal BindingType As BindingTypes,
                                               ByVal EncryptionType As EncryptionTypes, ByVal PortNumber As Integer,
                                               ByVal ServiceConfigsFlags As Server_ServiceConfigsFlags) As ServiceConfig
        If Not SPIBaseSource.IsSPICommonInitialized Then Throw New ApplicationException("InitServiceConfig was not called.")
        Dim lEnterExitId As Integer
        Dim sc As ServiceConfig = Nothing
        Try
            lEnterExitId = cSPI.SPIEnter("SPIComConfig.FindOrCreateServiceConfig2 " & ComputerName)
            Using SPIReaderWriterWait.CreateWriteLock(s_LockDBAndConfig)
                Dim NameUpper As String = ComputerName.ToUpperInvariant
                If s_ServiceConfigs.TryGetValue(NameUpper, sc) Then Return sc
                Dim row As DBAgentConfig.ServiceConfigsRow = (From s In s_DBConfig.ServiceConfigs
                                                              Where s.ComputerName.ToUpperInvariant = NameUpper
                                                              Order By s.DBGUID Select s).FirstOrDefault
                Dim NewRow As Boolean = row Is Nothing
                If NewRow Then
                    row = s_DBConfig.ServiceConfigs.NewServiceConfigsRow
                    With row
                        .AgentOptions = 0
                        .AlterDate = Date.UtcNow
                        .AlterUser = "System"
                        .CertFindType = 0
                        .CertMatchValue = ""
                        .ComputerName = ComputerName
                        .DBGUID = s_DBGuid
                        .DestLimitBytesPerMS = 0
                        .Flags = ServiceConfigsFlags
                        .MaxDiskBusy = 0
                        .MaxFileCopies = 0
                        .SendIPAddress = ""
                        .ServerId = 0
                        .ServiceConfigId = Guid.NewGuid
                        .SID = ""
                        .SystemLimitBytesPerMS = 0
                        .SystemLimitPercentOfNet = 1
                        .TimeoutSeconds = 0
                        .TracePath = ""
                        .VersionMajor = 0
                        .VersionMinor = 0
                    End With
                    s_DBConfig.ServiceConfigs.AddServiceConfigsRow(row)
                End If
                sc = New ServiceConfig(row, Me)
                ' Registered before its agents are made, because making them looks up the local
                ' computer's service configuration, which may be this one.
                s_ServiceConfigs.Add(NameUpper, sc)
                If NewRow AndAlso CreateDefaults Then
                    sc.CreateDefaultAgentConfigs(AccessName, ConfigFlags, BindingType, EncryptionType, PortNumber)
                Else
                    sc.BuildDestinationConfigs(CreateDefaults)
                End If
                sc.LoadOutboundConnections()
            End Using
        Catch ex As Exception
            SPI_AssertErrAttach(ex)
            Throw
        Finally
            cSPI.SPIExit(lEnterExitId)
        End Try
        Return sc
    End Function

    ''' <summary>Finds or builds the read-only view of a computer's configuration.</summary>
    Public Function FindOrCreateComputerConfig(ByVal ComputerName As String) As ComputerConfig
        If Not SPIBaseSource.IsSPICommonInitialized Then Throw New ApplicationException("InitServiceConfig was not called.")
        Using SPIReaderWriterWait.CreateWriteLock(s_LockDBAndConfig)
            Dim cc As ComputerConfig = Nothing
            If Not m_ComputerConfigs.TryGetValue(ComputerName.ToUpperInvariant, cc) Then
                cc = New ComputerConfig(Me, ComputerName)
                m_ComputerConfigs(ComputerName.ToUpperInvariant) = cc
            End If
            Return cc
        End Using
    End Function

    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Auto)>
    Friend Structure OSVERSIONINFOEX
        Public dwOSVersionInfoSize As Integer
        Public dwMajorVersion As Integer
        Public dwMinorVersion As Integer
        Public dwBuildNumber As Integer
        Public dwPlatformId As Integer
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=128)>
        Public szCSDVersion As String
        Public wServicePackMajor As Short
        Public wServicePackMinor As Short
        Public wSuiteMask As Short
        Public wProductType As Byte
        Public wReserved As Byte
    End Structure

    Friend Enum OSProductTypes As Byte
        VER_NT_WORKSTATION = 1
        VER_NT_DOMAIN_CONTROLLER = 2
        VER_NT_SERVER = 3
    End Enum

End Class
